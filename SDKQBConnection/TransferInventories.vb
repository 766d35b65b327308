' Loads inventory-transfer transactions from QuickBooks into a header table and a line table,
' keeps them current, and sends locally changed rows back to QuickBooks. Populate first asks for a
' record count. It then reads everything in one request, in sequential blocks, or through a worker
' thread that parses blocks into a queue while the calling thread writes them. RefreshFromQB
' removes transactions deleted in QuickBooks and then writes the changed ones, while UpdateQB
' reads pending database rows with their lines and sends an add, modify or delete request for
' each. Each step reads a request's outcome from shared globals such as gResponse, gStatusCode and
' gRetCount right after calling the request helper, and before the next request is made; all
' database writes go through SendResponseToDatabase, which hands the parsed list to the routine
' for the configured database type.
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Runtime.InteropServices
Imports Oracle.ManagedDataAccess.Client
Imports System.Threading
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Holds the state of one table's transfer: the working lists, the table names, the two queues
''' shared with the populate worker thread, and the events through which status, progress and
''' cancellation reach the caller. The lists, queues and mRecordCount are replaced or reset at the
''' start of an operation, so one instance should run one operation at a time; two overlapping runs
''' would overwrite each other's buffers.
''' </summary>
Public Class TransferInventories

    'Mandatory
    Public transferInventoryList As New List(Of TransferInventory)  'Mandatory
    ''' <summary>
    ''' Rows read from the database that wait to be pushed to QuickBooks; UpdateQB rebuilds it on
    ''' every run, in the order update, add, delete, and fills each row's line list before sending.
    ''' transferInventoryList just above is the general working buffer: populate, refresh and the
    ''' add and modify refresh paths each point it at a new list before parsing into it, rather than
    ''' clearing the old one.
    ''' </summary>
    Public transferInventoryListToUpd As New List(Of TransferInventory)  'Mandatory

    ''' <summary>
    ''' Passed to the request, trace and error helpers and used in log text. The parser looks for
    ''' the literal element names TransferInventoryQueryRs, TransferInventoryAddRs,
    ''' TransferInventoryModRs and TransferInventoryRet, so changing this constant alone does not
    ''' change what is parsed.
    ''' </summary>
    Public Const TableNameQB As String = "TransferInventory"  'Mandatory
    ''' <summary>
    ''' Passed to the database helpers for create, delete, append start and end and the operation
    ''' field. The SQL text in the four provider routines spells transferinventory and
    ''' transferinventorylineret out literally, so a table rename has to touch those strings as well
    ''' as this constant.
    ''' </summary>
    Public Const TableNameDB As String = "transferinventory"  'Mandatory
    ''' <summary>
    ''' Passed together with TableNameQB to the count, query, iterator, refresh and
    ''' deleted-transaction requests; the add, modify and delete requests take the table name only.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.TransferInventory
    ''' <summary>
    ''' None of these four flags, nor FullPopulate, is read inside this class; as Public Const
    ''' members they can be read without an instance.
    ''' </summary>
    Public Const InsertAllows As Boolean = True  'Mandatory
    Public Const UpdateAllows As Boolean = True  'Mandatory
    Public Const DeleteAllows As Boolean = True  'Mandatory
    Public Const FullPopulate As Boolean = True 'Mandatory

    'Only for this child
    Private mRecordCount As Integer = 0
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' Raw XML replies fetched by the worker thread. Each reply is enqueued, traced through Peek
    ''' and removed through Dequeue by that same thread in immediate succession, so the queue holds
    ''' at most one reply at a time and the parser works on the dequeued string rather than on
    ''' gResponse.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Hand-off between GetRecordsFromQb, which enqueues one parsed block per reply, and
    ''' PopulateBlockMultiThreat, which dequeues and writes them. Queue(Of T) does no locking of its
    ''' own, so both Enqueue and Dequeue take SyncLock on this queue object; Count is polled without
    ''' the lock by both sides to decide whether to wait.
    ''' </summary>
    Private mTransferInventoryParsedQueue As New Queue(Of List(Of TransferInventory))

    ''' <summary>
    ''' Raised on whatever thread is running the code: the "QuickBooks Queried" status in
    ''' GetRecordsFromQb fires on the worker thread, while the provider routines raise theirs on the
    ''' calling thread, so a handler that updates a user interface has to handle being called from
    ''' either.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)  'Mandatory
    ''' <summary>
    ''' Progress as (done, total). Header writes report gRecordSent against gtotalRecord; line
    ''' writes report the line index against that transfer's own line count; the QuickBooks pushes
    ''' report gRecordAdded, gRecordUpdated or gRecordDeleted against the totals read from
    ''' gTableList.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)  'Mandatory
    ''' <summary>
    ''' Raised on most cancel exits and also when the database connection cannot be opened. Several
    ''' exits return False without raising it: the cancel checks after SendResponseToDatabase, the
    ''' worker thread's exits, and PopulateBlockMultiThreat's first-block check when gCancel is not
    ''' set.
    ''' </summary>
    Public Event CancelEvent()  'Mandatory

    ''' <summary>
    ''' Entry point for a full load. It asks QuickBooks for the record count; a count above
    ''' gTask.AmountRecordsPerQuery hands off to one of the two block methods, otherwise a single
    ''' query fetches everything, which is parsed, then the table is cleared or recreated when
    ''' gAppendData is "del", and written in one pass. Example: with 1000 records per query, a count
    ''' of 800 takes the single-request path and a count of 2500 goes to a block method. Returns
    ''' True only after AppendEndQuery; a zero count, a failed or not-found query, a cancel and any
    ''' exception all return False.
    ''' </summary>
    Public Function Populate() As Boolean 'Mandatory

        Try

            glog.LogEntry(gInfo, "Populating TransferInventory Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating TransferInventory Table.") 'This Event Raising is mandatory

            ' gRecordSent is the progress counter the provider routines raise by one per header;
            ' it starts at zero so the first RecordEvent reports 1.
            gRecordSent = 0
            transferInventoryList = New List(Of TransferInventory)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.") 'This Event Raising is mandatory
            ' gCancel is polled between steps; each check raises CancelEvent and returns False
            ' before the next request or write starts, so nothing further is sent to QuickBooks or
            ' the database.
            If gCancel = True Then 'This If Statement is mandatory
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function 'This is mandatory
            End If 'This If Statement is mandatory

            '************************
            'Magic happens here
            GetRecordCount(TableNameQB, EnumTableName)
            ' A count of "0" skips the whole query block and falls through to the status-message
            ' check after it, so an empty table ends with False plus a warning or error log, and
            ' the existing database rows are not touched.
            If gRetCount = "0" Then 'This If Statement is mandatory 'If the Query falls 0
                'Do nothing. We actually don't need to do anything. It's done ;)
            Else 'This is mandatory
                ' The parsed count lands in gtotalRecord. If gRetCount is not an integer, TryParse
                ' fails, neither block method is chosen, and the code continues into the
                ' single-request path below.
                If Integer.TryParse(gRetCount, gtotalRecord) Then ' Try to convert
                    ' Strictly greater: a count equal to AmountRecordsPerQuery is still read in
                    ' one request. Both block methods are returned directly, so none of the
                    ' single-request code below runs for large tables.
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then 'If the count is more than the records per query
                        If gPopulateMultiThreading Then 'If the MultiThreading option is enabled
                            Return PopulateBlockMultiThreat() 'Call the Block method for large tables Multithreaded
                        Else 'This is mandatory
                            Return PopulateBlock() 'Call the Block method for large tables
                        End If 'This if statement is mandatory
                    End If 'This if statement is mandatory
                End If 'This if statement is mandatory

                RaiseEvent StatusEvent("Querying QuickBooks") 'This Event Raising is mandatory
                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Return False 'This is mandatory
                    Exit Function 'This is mandatory
                End If 'This if statement is mandatory
                'Magic happens here
                SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried") 'This Event Raising is mandatory

                ' Checked after the query returns and before the reply is examined; a cancel here
                ' discards the reply without parsing it.
                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Return False 'This is mandatory
                    Exit Function 'This is mandatory
                End If 'This if statement is mandatory

                ' An empty reply is treated as a failed request: gStatusMessage is logged and
                ' False returned before parsing, so the table is left as it was.
                If gResponse = "" Then 'This if statement raised an error
                    glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                    Return False
                    Exit Function
                End If

                '************************

                GetAttributes(TableNameQB)

                '**********************
                If gStatusCode = "0" Then 'This If Statement is mandatory 'If the Query is successfully answered by QuickBooks

                    ' This path passes an empty second argument; the worker thread passes the
                    ' reply text itself and PopulateBlock passes the running record count as a
                    ' string.
                    TracePopulateSave(TableNameQB, "") 'This Trace method is mandatory and adjust your gResponse data

                    ' No reply string is passed, so the parser reads gResponse; each
                    ' TransferInventoryRet in it becomes one item carrying its own lines.
                    WalkTransferInventoryQueryRs(transferInventoryList) 'This is the only part you have to change for Each table

                    RaiseEvent StatusEvent("Sending records to database") 'This Event Raising is mandatory

                    ' Checked after parsing and before the connection is opened, so a cancel here
                    ' leaves the database untouched.
                    If gCancel = True Then 'This if statement is mandatory
                        RaiseEvent CancelEvent() 'This Event Raising is mandatory
                        Return False 'This is mandatory
                        Exit Function  'This is mandatory
                    End If 'This if statement is mandatory

                    'Open database connection
                    If OpenDatabaseConnection() = False Then 'This if statement is mandatory
                        'Error connecting
                        glog.LogEntry(gError, "Error Populating TransferInventory Table. NO database connection.", gMyName, False)
                        ' A failed connection also raises CancelEvent; the log entry written just
                        ' before it records that the cause was the connection, not the user.
                        RaiseEvent CancelEvent() 'This Event Raising is mandatory
                        Return False 'This is mandatory
                        Exit Function  'This is mandatory
                    End If 'This if statement is mandatory
                    '****************************************
                    'ADO.Net Population
                    AppendStartQuery(TableNameDB) 'This method is mandatory
                    ' The table is cleared only after the reply parsed and the connection opened,
                    ' so a failed query or connection keeps the old rows. With "del",
                    ' gCreateTablesFromScratch chooses between recreating the table and deleting
                    ' its rows; any other gAppendData keeps the rows and leaves the provider
                    ' routines to insert or update. Here AppendStartQuery runs before this step,
                    ' while both block methods call it after clearing.
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then 'This if statement is mandatory
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString) 'This method is mandatory
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then 'This if statement is mandatory
                        DeleteRecordFromDB(TableNameDB, True) 'This method is mandatory
                    End If 'This if statement is mandatory

                    ' gtotalRecord is reset to the number of parsed items, so progress counts
                    ' against what will actually be written rather than the count reported by
                    ' QuickBooks earlier.
                    gtotalRecord = transferInventoryList.Count
                    gRecordSent = 0
                    'fill the database
                    ' ReSharper disable once UnusedVariable
                    SendResponseToDatabase(transferInventoryList) 'This method is mandatory
                    ' Provider errors are caught per item and inside SendResponseToDatabase, so a
                    ' write in which some items failed still reaches AppendEndQuery and returns
                    ' True; only a cancel returns False here.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB) 'This method is mandatory
                    Return True 'This is mandatory
                End If 'This if statement is mandatory
                '********************************
            End If 'This if statement is mandatory

            ' Reached only when the count was "0" or the query status was not "0". The exact
            ' QuickBooks no-match text is logged as a warning rather than an error, but both
            ' branches end with False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then 'This if statement is mandatory
                ' ReSharper disable once NotResolvedInText
                glog.LogEntry(gWarning, "TransferInventory is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False 'No records came in
            Else 'This if statement is mandatory
                glog.LogEntry(gError, "Error Populating  TransferInventory   Table. " & gStatusMessage, gMyName, False)
            End If 'This if statement is mandatory

            Return False
        Catch ex As Exception
            ' Any exception, including one thrown by a helper or by AppendEndQuery, is logged,
            ' recorded through NewError, and turns the whole load into False.
            glog.LogEntry(gError, "Error Populating TransferInventory  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Producer-consumer load for large tables: GetRecordsFromQb runs on its own thread, fetching
    ''' and parsing blocks into mTransferInventoryParsedQueue, while this thread opens the
    ''' connection, prepares the table and writes each block as it arrives. totalToReceive starts at
    ''' the count from Populate and drops by AmountRecordsPerQuery per block written. Example: 2500
    ''' records at 1000 per query gives 2500, 1500, 500 and then -500, so three blocks are written
    ''' before the loop ends. Returns True only after AppendEndQuery.
    ''' </summary>
    Private Function PopulateBlockMultiThreat() As Object 'Mandatory
        Dim sfilterListID As String = ""
        Dim totalToReceive As Integer = gtotalRecord
        Dim getRecordsFromQbThread As Thread = Nothing
        Try
            ' Both queues, mRecordCount and the working list are replaced or reset before the
            ' worker starts, so the loop below begins from an empty queue and a zero read count.
            mResponseQueue = New Queue(Of String)
            mTransferInventoryParsedQueue = New Queue(Of List(Of TransferInventory))
            mRecordCount = 0
            transferInventoryList = New List(Of TransferInventory)
            RaiseEvent StatusEvent("Querying QuickBooks") 'This Event Raising is mandatory
            If gCancel = True Then 'This if statement is mandatory
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function 'This is mandatory
            End If 'This if statement is mandatory
            'Magic Happens here

            'create a thread for calling to QB and read the records
            getRecordsFromQbThread = New Thread(AddressOf GetRecordsFromQb)
            ' The table is cleared only once the worker has parsed the first block and the
            ' connection is open, so a failed query or connection leaves the existing rows in
            ' place. Nothing from the queue is written until AppendStartQuery has run.
            getRecordsFromQbThread.Start()
            ' The lambda reads mTransferInventoryParsedQueue.Count each time it is invoked, so the
            ' helper sees blocks enqueued after this call rather than the count at the moment it
            ' was made.
            If Not FirstBlockParsed(getRecordsFromQbThread, Function() mTransferInventoryParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            ' The connection is opened only once the first block exists. If it fails, the worker
            ' is aborted so it stops issuing requests for blocks that would never be written.
            If OpenDatabaseConnection() = False Then
                'Error connecting
                getRecordsFromQbThread.Abort()
                glog.LogEntry(gError, "Error Populating TransferInventory Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
                Exit Function
            End If

            If gAppendData = "del" And gCreateTablesFromScratch = True Then 'This if statement is mandatory
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString) 'This method is mandatory
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then 'This if statement is mandatory
                DeleteRecordFromDB(TableNameDB, True) 'This method is mandatory
            End If 'This if statement is mandatory
            ' Here AppendStartQuery runs after the clearing step, as in PopulateBlock; Populate
            ' calls it before clearing.
            AppendStartQuery(TableNameDB)

            'Wait until all data inside of queue are saved before end the query and the thread
            While totalToReceive > 0
                ' Checked at the top of every pass, including the idle passes, so a cancel is
                ' noticed within about one 10 ms sleep while waiting; the worker is aborted so it
                ' stops requesting further blocks.
                If gCancel = True Then 'This if statement is mandatory
                    getRecordsFromQbThread.Abort()
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Return False 'This is mandatory
                    Exit Function 'This is mandatory
                End If 'This if statement is mandatory

                ' With nothing parsed yet the loop waits briefly and goes round again; this
                ' thread keeps polling until the worker enqueues the next block. Once the worker
                ' has ended with nothing left to write, the loop ends; a worker that failed before
                ' reading every record ends the load without the end query.
                If mTransferInventoryParsedQueue.Count = 0 Then
                    ' mRecordCount is written by the worker, which also replaced gtotalRecord with
                    ' the first reply's count plus remaining. Once the worker has ended, comparing
                    ' the two tells a finished read from one that stopped early.
                    If Not getRecordsFromQbThread.IsAlive AndAlso mTransferInventoryParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit While
                        glog.LogEntry(gError, "Populate Block MultiThreat TransferInventory  Table. Worker stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    ' Short sleeps keep this thread polling without blocking on the queue, so a
                    ' newly enqueued block is written soon after the worker adds it.
                    Thread.Sleep(10)
                    Continue While
                End If

                RaiseEvent StatusEvent("Sending records to database") 'This Event Raising is mandatory
                If gCancel = True Then 'This if statement is mandatory
                    getRecordsFromQbThread.Abort()
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Return False 'This is mandatory
                    Exit Function 'This is mandatory
                End If 'This if statement is mandatory

                'decrease the total we need to receive
                totalToReceive -= gTask.AmountRecordsPerQuery
                ' Same lock the worker takes for Enqueue. Only this thread dequeues, so the Count
                ' check above still holds when Dequeue runs.
                SyncLock mTransferInventoryParsedQueue
                    transferInventoryList = mTransferInventoryParsedQueue.Dequeue
                End SyncLock
                ' Each block goes through the same writer as the single-request load; the working
                ' list is then pointed at a new list, so it never keeps a reference to a block
                ' already written.
                SendResponseToDatabase(transferInventoryList)
                transferInventoryList = New List(Of TransferInventory)
            End While

            ' A cancel noticed only inside the provider routines reaches here and skips
            ' AppendEndQuery.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB) 'This method is mandatory
            Return True 'This is mandatory

        Catch ex As Exception
            ' The worker may still be alive when an exception arrives; aborting it stops it from
            ' fetching and queuing blocks after this method has already returned False.
            ' TraceErrorSave is then called with the table name.
            If getRecordsFromQbThread IsNot Nothing Then
                getRecordsFromQbThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat TransferInventory  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Worker body started by PopulateBlockMultiThreat. It issues the first iterator request, takes
    ''' the real total from that reply, then keeps asking for the next block by gIteratorID until
    ''' mRecordCount reaches gtotalRecord, parsing each reply into its own list and enqueuing it. It
    ''' never writes to the database and signals failure only by ending early and logging; the
    ''' consumer detects that through IsAlive and mRecordCount.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim parsedList As New List(Of TransferInventory)
        Try
            'Magic happens here
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' GetAttributes runs only when there is a reply. Together the two checks reject an
            ' empty reply and a non-zero status before anything is queued, so the consumer then
            ' finds the queue empty and this thread ended.
            If gResponse <> "" Then GetAttributes(TableNameQB)
            If gResponse = "" OrElse gStatusCode <> "0" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb TransferInventory  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            mResponseQueue.Enqueue(gResponse)
            'Warning!!! The Next rows are very important and they works perfectly on big volumes of Data
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount) 'hold the current count of records in this iteration
            ' Peek lets the trace see the reply while it is still queued; Dequeue then removes the
            ' same string and hands it to the parser, so this parse does not read gResponse.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek) 'This Trace method is mandatory and adjust your gResponse data
            WalkTransferInventoryQueryRs(parsedList, mResponseQueue.Dequeue)
            SyncLock mTransferInventoryParsedQueue
                mTransferInventoryParsedQueue.Enqueue(parsedList)
            End SyncLock
            ' The parsed list was enqueued by reference, so a new list is made before any further
            ' parsing; the worker never adds to a list the consumer may be writing.
            parsedList = New List(Of TransferInventory)
            RaiseEvent StatusEvent("QuickBooks Queried") 'This Event Raising is mandatory
            If gCancel = True Then 'This if statement is mandatory
                Exit Sub
            End If 'This if statement is mandatory

            'Run until recordCount = total record to get
            Do While mRecordCount < gtotalRecord

                ' A cancel ends the worker without raising an event; the consumer checks gCancel
                ' itself and raises CancelEvent there.
                If gCancel = True Then 'This if statement is mandatory
                    Exit Sub
                End If 'This if statement is mandatory

                '---Start check if the queue is full---
                While mTransferInventoryParsedQueue.Count > 10
                    'pause a loop for around 100 milliseconds until something saved the queue
                    Thread.Sleep(100)
                End While
                '---End check if the queue is full---

                'Magic happens here
                'run a different loop for pecking the iterator id
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

                ' Each response is queued, traced through Peek and parsed through Dequeue in turn.
                ' The wait above pauses in 100 ms steps while more than 10 parsed blocks are
                ' queued.
                mResponseQueue.Enqueue(gResponse)
                parsedList = New List(Of TransferInventory)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek) 'This Trace method is mandatory and adjust your gResponse data
                WalkTransferInventoryQueryRs(parsedList, mResponseQueue.Dequeue)
                SyncLock mTransferInventoryParsedQueue
                    mTransferInventoryParsedQueue.Enqueue(parsedList)
                End SyncLock
                ' The count is advanced only after the block is queued. If gRetCount does not
                ' parse, Integer.Parse throws and the worker ends through the Catch with
                ' mRecordCount short of gtotalRecord, which the consumer reports as an early stop.
                mRecordCount += Integer.Parse(gRetCount) 'hold the current count of records in this iteration

            Loop
        Catch ex As Exception
            ' An abort from the consumer arrives here as an exception whose message is matched by
            ' text; that case and a cancel end silently. Any other exception is logged and then
            ' recorded through NewError.
            If ex.Message.Contains("Thread was being aborted") Or gCancel = True Then
                Exit Sub
            Else
                glog.LogEntry(gError, "ErrorGetRecordsFromQb TransferInventory  Table. " + ex.Message, gMyName, False)
            End If
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sequential block load used when multithreading is off: fetch a block, parse it, write it,
    ''' trace, and repeat, all on the calling thread. The first block is fetched and checked before
    ''' the table is cleared, and the total is taken from the first reply, so gtotalRecord is
    ''' replaced after the first write. Returns True after AppendEndQuery; a cancel or an exception
    ''' returns False.
    ''' </summary>
    Private Function PopulateBlock() As Boolean 'Mandatory

        Try

            ' gRecordSent counts rows handed to the database for progress, mRecordCount counts
            ' records read from QuickBooks and drives the loop; both start at zero.
            gRecordSent = 0
            mRecordCount = 0
            transferInventoryList = New List(Of TransferInventory)
            RaiseEvent StatusEvent("Querying QuickBooks") 'This Event Raising is mandatory
            If gCancel = True Then 'This if statement is mandatory
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function 'This is mandatory
            End If 'This if statement is mandatory

            'Magic happens here
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "") 'This first iteration gets the first block of records. Call the first GetRecordData (True)

            RaiseEvent StatusEvent("QuickBooks Queried") 'This Event Raising is mandatory
            If gCancel = True Then 'This if statement is mandatory
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function 'This is mandatory
            End If 'This if statement is mandatory
            ' The first reply is checked, and the connection opened, before the table is cleared.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            ' Reads gResponse, the reply just fetched, so each block is parsed before the next
            ' request is issued.
            WalkTransferInventoryQueryRs(transferInventoryList)

            RaiseEvent StatusEvent("Sending records to database") 'This Event Raising is mandatory
            If gCancel = True Then 'This if statement is mandatory
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function 'This is mandatory
            End If 'This if statement is mandatory

            'Open database connection
            If OpenDatabaseConnection() = False Then 'This if statement is mandatory
                'Error connecting
                glog.LogEntry(gError, "Error Populating TransferInventory Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function  'This is mandatory
            End If 'This if statement is mandatory
            'Populate the database first offset by the first block
            If gAppendData = "del" And gCreateTablesFromScratch = True Then 'This if statement is mandatory
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then 'This if statement is mandatory
                DeleteRecordFromDB(TableNameDB, True) 'This method is mandatory
            End If
            AppendStartQuery(TableNameDB) 'This method is mandatory

            ' ReSharper disable once UnusedVariable
            SendResponseToDatabase(transferInventoryList) 'This method is mandatory
            ' The first block is written before this line, so its progress uses the count from
            ' Populate; from here the total is first block plus remaining. Example: a first block
            ' of 500 with 1200 remaining gives 1700 and mRecordCount 500, and the loop then runs
            ' three more times, reaching 1000, 1500 and 1700.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount) ' Update the Total Match QB Query (Remaining + first block)
            mRecordCount += Integer.Parse(gRetCount) 'hold the current count of records in this iteration

            TracePopulateSave(TableNameQB, mRecordCount.ToString) 'This Trace method is mandatory and adjust your gResponse data

            'Run until recordCount = total record to get
            Do While mRecordCount < gtotalRecord

                ' A new list per block, so each write holds only this block's records; gRecordSent
                ' is not reset, so progress keeps counting across blocks.
                transferInventoryList = New List(Of TransferInventory)

                RaiseEvent StatusEvent("Querying QuickBooks") 'This Event Raising is mandatory
                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Return False 'This is mandatory
                    Exit Function 'This is mandatory
                End If 'This if statement is mandatory

                'Magic happens here
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID) 'Add the function to process

                RaiseEvent StatusEvent("QuickBooks Queried") 'This Event Raising is mandatory
                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Return False 'This is mandatory
                    Exit Function 'This is mandatory
                End If 'This if statement is mandatory

                'Increment the Control to the total retrieved
                mRecordCount += Integer.Parse(gRetCount) 'hold the current count of records in this iteration

                ' mRecordCount was already advanced above, so a block whose parse fails is still
                ' counted as read and the loop goes on to the next block rather than asking for
                ' the same one again.
                WalkTransferInventoryQueryRs(transferInventoryList)

                RaiseEvent StatusEvent("Sending records to database") 'This Event Raising is mandatory
                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Return False 'This is mandatory
                    Exit Function 'This is mandatory
                End If 'This if statement is mandatory

                ' ReSharper disable once UnusedVariable
                SendResponseToDatabase(transferInventoryList) 'This method is mandatory
                'Make a new trace and pending the next block
                TracePopulateSave(TableNameQB, mRecordCount.ToString) 'This Trace method is mandatory and adjust your gResponse data
            Loop
            'No more pending element enter the SQL instruction and close the connection
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB) 'This method is mandatory
            Return True 'This is mandatory
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block TransferInventory  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental update. Deleted transactions are removed first, then the changed records
    ''' returned by SendRequestToQB_RefreshOperation are written with mRefreshing set, so each item
    ''' is looked up by TxnID and updated in place or inserted. It never clears the table and calls
    ''' neither AppendStartQuery nor AppendEndQuery. Returns True after a write; the no-match
    ''' statuses, errors and cancels return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing TransferInventory Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing TransferInventory Table.") 'This Event Raising is mandatory

            gRecordSent = 0
            transferInventoryList = New List(Of TransferInventory)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.") 'This Event Raising is mandatory
            If gCancel = True Then 'This If Statement is mandatory
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function 'This is mandatory
            End If 'This If Statement is mandatory
            RaiseEvent StatusEvent("Querying QuickBooks") 'This Event Raising is mandatory
            If gCancel = True Then 'This if statement is mandatory
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function 'This is mandatory
            End If 'This if statement is mandatory

            ' Deletions are processed before the changed-records query and whatever its outcome;
            ' errors inside are caught there, so a failed deleted-transaction query does not stop
            ' the refresh.
            HandlesDeletedTxnFromQB()

            'Actually here starts the rebuild part
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried") 'This Event Raising is mandatory
            If gCancel = True Then 'This if statement is mandatory
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function 'This is mandatory
            End If 'This if statement is mandatory

            '************************

            If gResponse = "" Then 'This if statement raised an error
                glog.LogEntry(gError, "TransferInventory: " & gStatusMessage, gMyName, False)
                Return False 'This is mandatory
                Exit Function
            End If 'This if statement raised an error
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then 'This If Statement is mandatory 'If the Query is successfully answered by QuickBooks

                TraceRefreshSave(TableNameQB) 'This Trace method is mandatory and adjust your gResponse data

                WalkTransferInventoryQueryRs(transferInventoryList) 'This is the only part you have to change for Each table

                RaiseEvent StatusEvent("Sending records to database") 'This Event Raising is mandatory

                ' A cancel here returns before anything is written; rows already removed by
                ' HandlesDeletedTxnFromQB stay removed.
                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Return False 'This is mandatory
                    Exit Function  'This is mandatory
                End If 'This if statement is mandatory

                ' Progress for a refresh counts against the number of changed records parsed, not
                ' against a count query.
                gtotalRecord = transferInventoryList.Count
                gRecordSent = 0

                'fill the database
                mRefreshing = True
                ' ReSharper disable once UnusedVariable
                SendResponseToDatabase(transferInventoryList) 'This method is mandatory
                ' SendResponseToDatabase catches its own exceptions, so this reset always runs
                ' after the write and later populate writes are not forced into the per-item
                ' lookup.
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True 'This is mandatory

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then 'This if statement is mandatory
                glog.LogEntry(gInfo, "TransferInventory table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False 'This is mandatory
            ElseIf gStatusMessage = "TransferInventory table. A query request did not find a matching object in QuickBooks" Then 'This if statement is mandatory
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False 'This is mandatory
            Else 'This if statement is mandatory
                ' Any other status is logged as an error and falls through to the final Return
                ' False.
                glog.LogEntry(gError, "Error Refreshing TransferInventory table. " & gStatusMessage, gMyName, False)
            End If 'This if statement is mandatory
            Return False 'This is mandatory

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing TransferInventory table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False 'This is mandatory
        End Try

    End Function

    ''' <summary>
    ''' Queries QuickBooks for deleted transactions of this type and removes each one's line rows
    ''' and then its header row from the database. Only deletions reported through wasDeleted are
    ''' logged, using the deleted record's PrintData text. Exceptions are logged and recorded here
    ''' and not passed to the caller.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()

        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, EnumTableName)

            GetAttributesTxnDeleted() 'This gets basic attributes for all responses

            ' Only a status of "0" processes the list; any other status does nothing, and nothing
            ' is logged here for it.
            If gStatusCode = "0" Then 'same thing as before but for deleted elements of the selected Qb Table
                WalkTxnDeletedRetQueryRs()

                Dim wasDeleted As Boolean = False
                ' The list is walked after WalkTxnDeletedRetQueryRs has run; with no entries the
                ' loop does nothing and no rows are touched.
                For Each deletedTxn In gTxnDeletedRetList

                    ' Both deletes key on the deleted TxnID: the line rows through their parent
                    ' TxnID, then the header row itself.
                    DeleteChildRecordFromDB("transferinventorylineret", deletedTxn.TxnID)
                    DeleteTxnRecordFromDB(TableNameDB, deletedTxn.TxnID, wasDeleted)

                    If wasDeleted Then
                        glog.LogEntry(gInfo, deletedTxn.PrintData(), "TxnDeleted", False)
                    End If
                Next
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB TransferInventory table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "", Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' Pushes local changes to QuickBooks. It reads three sets of pending rows into one list, loads
    ''' each row's lines from transferinventorylineret, and then dispatches each row by its
    ''' Operation value. Every item gets its own request ID, and an exception in one item is logged
    ''' and the loop moves on. Returns True once every item has been tried; a cancel returns False
    ''' and stops before the next item.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. TransferInventory table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. TransferInventory table.") 'This Event Raising is mandatory
            gRecordSent = 0 'This is mandatory
            ' Request IDs start at 1 and advance by one per item whether it succeeded, failed or
            ' threw, so IDs are unique within one run. Example: three items get 1, 2 and 3 even if
            ' the second throws.
            Dim intRequestID As Integer = 1 'The rule of the Request ID comes from all the tables you are going to add records of.
            'We suggest ascending ID due is easier to handle if you get any error 
            gResponseXmlList = New List(Of Tuple(Of String, String)) 'You shouldn't need this
            gRequestXmlList = New List(Of Tuple(Of String, String)) 'You shouldn't need this either
            transferInventoryListToUpd = New List(Of TransferInventory) 'Create the basic object
            RaiseEvent StatusEvent("Querying database...") 'This Event Raising is mandatory
            If gCancel = True Then 'This if statement is mandatory
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function 'This is mandatory
            End If 'This if statement is mandatory

            'Get the appropriate database records for update, add or delete
            'Update Records
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A Nothing reader means this set is skipped. A new TransferInventory is created after
            ' each Add because the list holds references; refilling one object would leave every
            ' entry equal to the last row read.
            If dataReaderObject IsNot Nothing Then
                Dim item As New TransferInventory
                While dataReaderObject.Read
                    item.SetDataFromDB(dataReaderObject)
                    transferInventoryListToUpd.Add(item)
                    item = New TransferInventory
                End While
                ' Each reader is closed before the next query reuses dataReaderObject.
                dataReaderObject.Close()
            End If

            'Add Records
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            ' Rows to add are appended after the rows to update, so within one run every modify is
            ' sent before any add.
            If dataReaderObject IsNot Nothing Then
                Dim item As New TransferInventory
                While dataReaderObject.Read
                    item.SetDataFromDB(dataReaderObject)
                    transferInventoryListToUpd.Add(item)
                    item = New TransferInventory
                End While
                dataReaderObject.Close()
            End If

            'Delete Records

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            ' Rows to delete come last, so every modify and add in the run is sent before any
            ' delete.
            If dataReaderObject IsNot Nothing Then
                Dim item As New TransferInventory
                While dataReaderObject.Read
                    item.SetDataFromDB(dataReaderObject)
                    transferInventoryListToUpd.Add(item)
                    item = New TransferInventory
                End While
                dataReaderObject.Close()
            End If

            If gCancel = True Then 'This if statement is mandatory
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function 'This is mandatory
            End If 'This if statement is mandatory

            For Each Item In transferInventoryListToUpd

                ' Lines are loaded per header by its TxnID and attached to that header object, so
                ' the add and modify XML builders see the whole transaction; a new
                ' TransferInventoryLineRet is created after each Add for the same reference reason
                ' as the headers.
                dataReaderObject = GetDataRecordsByTableChildName("transferinventorylineret", Item.TxnID)

                '*******************************
                'RECORD DATA
                Dim subitem As New TransferInventoryLineRet

                While dataReaderObject.Read
                    subitem.SetDataFromDB(dataReaderObject)
                    Item.transferInventoryLineRetList.Add(subitem)
                    subitem = New TransferInventoryLineRet
                End While
                dataReaderObject.Close()
                ' A cancel while loading lines returns False before any request is sent to
                ' QuickBooks.
                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Return False 'This is mandatory
                    Exit Function 'This is mandatory
                End If 'This if statement is mandatory
            Next


            RaiseEvent StatusEvent("Database queried") 'This Event Raising is mandatory
            If gCancel = True Then 'This if statement is mandatory
                RaiseEvent CancelEvent() 'This Event Raising is mandatory
                Return False 'This is mandatory
                Exit Function 'This is mandatory
            End If 'This if statement is mandatory
            'Actually here starts the rebuild part
            gRecordDeleteCount = (gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount)
            gRecordAddCount = (gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount)
            gRecordUpdateCount = (gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount)
            For Each Item In transferInventoryListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are set before dispatch; the three operation
                    ' methods pass gIDKEYUpdating to NewError, and AddRecords and ModRecords copy
                    ' gUserData onto the record rebuilt from the reply.
                    gIDKEYUpdating = Item.TxnID
                    gUserData = Item.UserData
                    ' An Operation value other than "delete", "add" or "update" matches none of
                    ' these lines, so the item is skipped but still uses up a request ID.
                    If Item.Operation = "delete" Then DeleteRecords(Item)
                    If Item.Operation = "add" Then AddRecords(Item, intRequestID)
                    If Item.Operation = "update" Then ModRecords(Item, intRequestID)
                    intRequestID = intRequestID + 1
                Catch ex As Exception
                    intRequestID = intRequestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks TransferInventory table. TxnID:" & Item.TxnID & ". " + ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try
                ' Checked after each item, so the item in progress finishes first; items already
                ' sent to QuickBooks stay sent.
                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Return False 'This is mandatory
                    Exit Function 'This is mandatory
                End If 'This if statement is mandatory
            Next

            '*********************************
            'If the program reach this point you don't need to worry about update the flags is just possible these records were updated
            '*********************************
            TraceUpdateSave(TableNameQB) 'This Trace method is mandatory and adjust your gResponse data
            ' Reached even when individual items failed; those failures are logged and recorded
            ' through NewError and do not change the return value.
            Return True 'This is mandatory
        Catch ex As Exception
            ' The reader shared by the three queries and the line loop is closed here if an
            ' exception left it open.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks TransferInventory table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends a delete for one transaction and stores the request and reply XML under its TxnID. On
    ''' status "0" it counts the deletion and, when gRefreshDatabase is set, removes the header and
    ''' line rows locally. Any other status is logged, recorded with NewError and passed to
    ''' SetOperationFieldTxnID for that TxnID, and the local rows are kept.
    ''' </summary>
    Private Sub DeleteRecords(_tempTransferInventory As TransferInventory)

        Dim wasDeleted As Boolean
        Try

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' The request XML is read from gXmlBuilder right after this call and stored with the
            ' reply.
            DeleteTxnRecordFromQB(_tempTransferInventory.TxnID, TableNameQB)

            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTransferInventory.TxnID, gXmlBuilder.GetXmlRequest))
            ' The reply text and any QuickBooks error text are stored as one concatenated string
            ' for this TxnID.
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTransferInventory.TxnID, gResponse & gResponseQBError))

            ' Unlike add and modify, success here depends on gStatusCode alone.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempTransferInventory.TxnID, gMyName, False)
                ' With gRefreshDatabase off, QuickBooks changes but the local rows stay, and a
                ' warning is logged for each item.
                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempTransferInventory.TxnID, wasDeleted)
                    DeleteChildRecordFromDB("transferinventorylineret", _tempTransferInventory.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempTransferInventory.TxnID, gMyName, False)

                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else '<>0
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: TransferInventory. Record: " & _tempTransferInventory.TxnID & ". " & gStatusMessage, gMyName, False)

                SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception

            glog.LogEntry(gError, "Error deleting record from QuickBooks. TransferInventory table. TxnID:" & _tempTransferInventory.TxnID & ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one transaction to QuickBooks: validate with CheckBeforeSend_AddRq, build the request
    ''' between header and footer, send it, then read the status. On success with gRefreshDatabase,
    ''' the local rows are replaced by the record as QuickBooks returned it, so the database row
    ''' takes the TxnID from the reply. A validation failure sends nothing and stores the error list
    ''' as the reply for that TxnID.
    ''' </summary>
    Private Sub AddRecords(_tempTransferInventory As TransferInventory, _requestID As Integer)
        Dim strErrorList As String
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            strErrorList = "" 'Control variable. Not not change until you customize the code

            '-----add your code for AddRecords here----
            'This function will call a simple update or insert (AKA upsert) for each record.
            'Preupdate values to ignore on the insert record 
            '-------------------------------------------

            strErrorList = _tempTransferInventory.CheckBeforeSend_AddRq()
            ' An empty error list means the record passed validation; any text in it is reported
            ' in the Else branch without building a request.
            If strErrorList = "" Then
                'This could be done in a more efficient manner using a process We opted to do it a bit differnetly to maximize readability
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq ends the add before the footer is built
                ' or anything is sent; nothing is logged or added to the request lists on that
                ' exit.
                If _tempTransferInventory.BuildXml_AddRq() <> "" Then Exit Sub

                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends what the header, record and footer calls assembled, and
                ' GetAttributesFromAddRs is called before the status globals are read below.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)

                ' QuickBooks error text takes precedence over the severity; the success path below
                ' replaces the value with "Added" only when the database is refreshed.
                If Not gResponseQBError = "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Request and reply are stored under the local TxnID, which is what the record had
                ' before the reply was read.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTransferInventory.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTransferInventory.TxnID, gResponse))

                ' Any severity other than "Error" counts as success, so a warning reply is counted
                ' as added as long as the reply is not empty.
                If (gStatusSeverity <> "Error") And (gResponse <> "") Then
                    ' successfully added
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase Then

                        ' The row that was sent is removed and rewritten from the AddRs. The
                        ' operation field is then set on the TxnID taken from the response, which
                        ' can differ from the key the database row had before.
                        '*********************************************
                        'This population comes from the Response of the edit
                        '*********************************************
                        transferInventoryList = New List(Of TransferInventory)
                        ' The third argument makes the parser look for the TransferInventoryAddRs
                        ' element in gResponse instead of a query response.
                        WalkTransferInventoryQueryRs(transferInventoryList, gResponse, True)
                        ' The transfer is in QuickBooks now; when the reply held no record, the row
                        ' kept under the local TxnID is marked so that it is not added again.
                        If transferInventoryList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)
                        'Change the userdata with this function, as default the Response has no UserData available.
                        ' First throws when the reply held no record, and the Catch below logs it
                        ' before the local rows are touched.
                        transferInventoryList.First.UserData = gUserData
                        ' Rows under the local TxnID are removed before the reply's record is
                        ' written, so the old key does not survive beside the new one; the write
                        ' then goes through the normal provider path for the reply's TxnID.
                        DeleteTxnRecordFromDB(TableNameDB, _tempTransferInventory.TxnID, False)
                        DeleteChildRecordFromDB("transferinventorylineret", _tempTransferInventory.TxnID)

                        RaiseEvent StatusEvent("Record deleted on the database...")
                        SendResponseToDatabase(transferInventoryList) 'This method is mandatory
                        ' gOperationResult becomes "Added" only on this refresh path; without
                        ' gRefreshDatabase it keeps the severity or the QuickBooks error text.
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, transferInventoryList.First.TxnID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If


                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: TransferInventory. " & gStatusMessage, gMyName, False)
                    SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)

                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' Nothing was built, so an empty request is stored and the validation messages are
                ' stored as the reply.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTransferInventory.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTransferInventory.TxnID, strErrorList))
                glog.LogEntry(gError, "TransferInventory table. TxnID: " & _tempTransferInventory.TxnID & ". Error . " & strErrorList, gMyName, False)
                NewError(TableNameQB, "AddRecords", strErrorList, gIDKEYUpdating, Nothing)

                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception

            glog.LogEntry(gError, "Error adding record to QuickBooks from database. TransferInventory table. TxnID:" & _tempTransferInventory.TxnID & ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Modifies one transaction in QuickBooks. The request is built and sent inside a loop: when
    ''' the reply's status code is "3200", the EditSequence from that reply is copied onto the
    ''' record and the request is rebuilt and sent again; any other status ends the loop. On success
    ''' with gRefreshDatabase, the record from the reply is written back through the provider
    ''' routine without deleting the row first, and "Updated" is recorded whether or not the
    ''' database is refreshed.
    ''' </summary>
    Private Sub ModRecords(_tempTransferInventory As TransferInventory, _requestID As Integer)

        Dim strOutput As String
        Dim strErrorList As String
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            strOutput = "" 'Leave empty this is the parsed outpuit
            strErrorList = "" 'Leave empty this is string filer for a List

            strErrorList = _tempTransferInventory.CheckBeforeSend_ModRq()

            If strErrorList = "" Then
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' As in AddRecords, a non-empty BuildXml_ModRq result exits without sending or
                    ' logging. Each pass builds a fresh header and body, so the EditSequence
                    ' copied in the previous pass is in the resent request.
                    If _tempTransferInventory.BuildXml_ModRq <> "" Then Exit Sub

                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then 'Get a new external Edit sequence from the database
                        Dim tempList As New List(Of TransferInventory)
                        ' Parses the ModRs element of that reply into a scratch list; First throws
                        ' if the reply holds no TransferInventoryRet, which ends the modify
                        ' through the Catch.
                        WalkTransferInventoryQueryRs(tempList, gResponse, False, True)
                        _tempTransferInventory.EditSequence = tempList.First.EditSequence
                    Else
                        Exit Do
                    End If

                Loop

                If Not gResponseQBError = "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTransferInventory.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTransferInventory.TxnID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' Set before the gRefreshDatabase check, so "Updated" is recorded whether or
                    ' not the database is refreshed, unlike "Added" in AddRecords.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        '*********************************************
                        'This population comes from the Response of the edit
                        '*********************************************
                        transferInventoryList = New List(Of TransferInventory)
                        WalkTransferInventoryQueryRs(transferInventoryList, gResponse, False, True)
                        'Change the userdata with this function, as default the Response has no UserData available.
                        transferInventoryList.First.UserData = gUserData
                        ' No rows are deleted first: the provider routine decides between UPDATE
                        ' and INSERT for the reply's TxnID, and with gSupportSubTablesPopulate
                        ' that transfer's lines are deleted and inserted again from the reply.
                        SendResponseToDatabase(transferInventoryList) 'This method is mandatory

                        SetOperationFieldTxnID(TableNameDB, transferInventoryList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If

                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: TransferInventory. " & gStatusMessage, gMyName, False)
                    SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)

                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")

                End If
            Else

                ' Validation failed, so nothing was sent; unlike AddRecords, no StatusEvent is
                ' raised on this branch.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempTransferInventory.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempTransferInventory.TxnID, strErrorList))
                glog.LogEntry(gError, "TransferInventory table. TxnID: " & _tempTransferInventory.TxnID & ". Error . " & strErrorList, gMyName, False)
                NewError(TableNameQB, "ModRecords", strErrorList, gIDKEYUpdating, Nothing)

            End If

        Catch ex As Exception

            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. TransferInventory table. TxnID:" & _tempTransferInventory.TxnID & ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a parsed list to whichever database gDatabaseSchema names. Errors per item are logged
    ''' inside the provider methods; anything escaping them is logged here and added to the
    ''' error list.
    ''' </summary>
    Private Sub SendResponseToDatabase(_transferInventoryList As List(Of TransferInventory))
        Try

            ' Azure shares the SQL Server path. A DbType not listed falls through the Select
            ' and writes nothing, without a log entry.
            Select Case gDatabaseSchema.DbType
                ' Each provider routine takes the whole list, writes all headers first and then,
                ' when gSupportSubTablesPopulate is set, replaces the line rows in a second pass.
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_transferInventoryList)
                Case Enumerations.DatabaseType.SqlServer
                    SQLServerPopulate(_transferInventoryList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_transferInventoryList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_transferInventoryList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_transferInventoryList)
            End Select

        Catch ex As Exception
            ' Exceptions that escape a provider routine are logged here, and the caller carries on
            ' as if the write had finished.
            glog.LogEntry(gError, "Error Sending TransferInventory Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes headers to Access through OleDb. For each item a COUNT(*) on TxnID chooses between
    ''' UPDATE and INSERT, the statement is built from non-empty fields only, and an exception on
    ''' one item is logged before the loop moves on; a second pass replaces each transfer's line
    ''' rows. OleDb binds parameters by position, not by name, so each parameter must be added in
    ''' the same order as its placeholder appears in the SQL text.
    ''' </summary>
    Private Sub AccessPopulate(_transferInventoryList As List(Of TransferInventory))
        Dim strSqlStatement As String = ""
        Dim Sql As String = ""
        Dim strColumns As String = ""
        Dim strValues As String = ""
        Dim RecordCount As Object = 0

        ' The statement variables are declared once and reused, so strSqlStatement is reset per
        ' item and the Catch can log the text of the item that failed.
        For Each Item In _transferInventoryList
            Try
                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Exit Sub 'This is mandatory
                End If
                ' Counted before the write, so an item that fails still advances the progress
                ' counter.
                gRecordSent = gRecordSent + 1
                strSqlStatement = ""
                'Test the presence of a record

                RaiseEvent StatusEvent("Sending to database: TransferInventory")
                ' The total is whatever the caller put in gtotalRecord: the parsed count on the
                ' single-request and refresh paths, the QuickBooks total on the block paths.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence lookup runs only when the user-data field is supported,
                ' gAppendData is empty or a refresh is writing. Otherwise no SELECT is issued and the item goes straight
                ' to the INSERT branch.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The lookup keys on TxnID only; If(Item.TxnID, "") turns Nothing into an
                    ' empty string so the parameter always carries a value.
                    Sql = "SELECT COUNT(*) FROM transferinventory WHERE TxnID = @TxnID"
                    commandAccess = New OleDbCommand(Sql, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@TxnID", If(Item.TxnID, ""))
                    RecordCount = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If
                ' RecordCount is an Object, so this comparison is late-bound and accepts whatever
                ' numeric type the provider returns for COUNT(*). It is declared once per call;
                ' because the lookup condition above does not change within a call, either every item in the
                ' list is looked up or none is, and with none RecordCount stays 0 and every item
                ' is inserted.
                If RecordCount > 0 Then
                    'Run a SQL statement
                    '*********************************************
                    'Here comes the update or the delete to avoid duplicate
                    '*********************************************
                    strSqlStatement = "UPDATE transferinventory Set "
                    ' A new command per statement; it is disposed after running, and in the Catch
                    ' if the statement fails.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' Only non-empty fields are written, so an empty value never overwrites a
                        ' stored one. The first clause carries no leading comma and each later one
                        ' does; if TimeCreated is empty the text starts "UPDATE transferinventory
                        ' Set ,TimeModified=..." and the Replace below removes that comma.
                        If Not Item.TimeCreated = "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Item.TimeCreated))
                            strSqlStatement = strSqlStatement & "TimeCreated=@TimeCreated"
                        End If

                        If Not Item.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Item.TimeModified))
                            strSqlStatement = strSqlStatement & ",TimeModified=@TimeModified"
                        End If

                        If Not Item.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", Item.EditSequence)
                            strSqlStatement = strSqlStatement & ",EditSequence=@EditSequence"
                        End If

                        If Not Item.TxnNumber = "" Then
                            ' TxnNumber is converted to Integer; Integer.Parse throws on a
                            ' non-numeric value, and the item is then skipped through the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(Item.TxnNumber))
                            strSqlStatement = strSqlStatement & ",TxnNumber=@TxnNumber"
                        End If

                        If Not Item.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(Item.TxnDate))
                            strSqlStatement = strSqlStatement & ",TxnDate=@TxnDate"
                        End If

                        If Not Item.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", Item.RefNumber)
                            strSqlStatement = strSqlStatement & ",RefNumber=@RefNumber"
                        End If

                        If Not Item.FromInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", Item.FromInvSiteRef_ListID)
                            strSqlStatement = strSqlStatement & ",FromInvSiteRef_ListID=@FromInvSiteRef_ListID"
                        End If

                        If Not Item.FromInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", Item.FromInvSiteRef_FullName)
                            strSqlStatement = strSqlStatement & ",FromInvSiteRef_FullName=@FromInvSiteRef_FullName"
                        End If

                        If Not Item.ToInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", Item.ToInvSiteRef_ListID)
                            strSqlStatement = strSqlStatement & ",ToInvSiteRef_ListID=@ToInvSiteRef_ListID"
                        End If

                        If Not Item.ToInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", Item.ToInvSiteRef_FullName)
                            strSqlStatement = strSqlStatement & ",ToInvSiteRef_FullName=@ToInvSiteRef_FullName"
                        End If

                        If Not Item.FromInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", Item.FromInvSiteLocRef_ListID)
                            strSqlStatement = strSqlStatement & ",FromInvSiteLocRef_ListID=@FromInvSiteLocRef_ListID"
                        End If

                        If Not Item.FromInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", Item.FromInvSiteLocRef_FullName)
                            strSqlStatement = strSqlStatement & ",FromInvSiteLocRef_FullName=@FromInvSiteLocRef_FullName"
                        End If

                        If Not Item.ToInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", Item.ToInvSiteLocRef_ListID)
                            strSqlStatement = strSqlStatement & ",ToInvSiteLocRef_ListID=@ToInvSiteLocRef_ListID"
                        End If

                        If Not Item.ToInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", Item.ToInvSiteLocRef_FullName)
                            strSqlStatement = strSqlStatement & ",ToInvSiteLocRef_FullName=@ToInvSiteLocRef_FullName"
                        End If

                        If Not Item.Memo = "" Then
                            ' Memo is bracketed because MEMO is a reserved word in Access SQL; the
                            ' parameter name is only a label, since OleDb binds by position.
                            .Parameters.AddWithValue("@FooMemo", Item.Memo)
                            strSqlStatement = strSqlStatement & ",[Memo]=@FooMemo"
                        End If

                        If Not Item.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", Item.ExternalGUID)
                            strSqlStatement = strSqlStatement & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' LSData is set to an empty string on every update whatever it held
                        ' before; the INSERT below leaves the column out.
                        .Parameters.AddWithValue("@LSData", "")
                        strSqlStatement = strSqlStatement & ",LSData=@LSData"

                        ' An empty UserData keeps the stored value; AddRecords and ModRecords set
                        ' UserData on the rebuilt record from gUserData before it gets here.
                        If Not Item.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", Item.UserData)
                            strSqlStatement = strSqlStatement & ",UserData=@UserData"
                        End If

                        'WHERE CLAUSE-------------------------------
                        .Parameters.AddWithValue("@TxnID", If(Item.TxnID, ""))
                        ' @TxnID is added last because its placeholder is the last one in the
                        ' text, after every SET clause; with positional binding any other order
                        ' would put values in the wrong columns.
                        strSqlStatement = strSqlStatement & " WHERE TxnID=@TxnID"
                        strSqlStatement = strSqlStatement.Replace("UPDATE transferinventory Set ,", "UPDATE transferinventory Set ")

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSqlStatement
                    End With
                    'Run a SQL statement
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()


                    ' Counted only after ExecuteNonQuery returns, so a statement that throws is
                    ' not counted.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strColumns = ""
                    strValues = ""
                    strSqlStatement = "INSERT INTO transferinventory ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        'The primary key in the table to test and see if it exists or not-----------------
                        If Not Item.TxnID = "" Then
                            ' The column list starts with TxnID, which has no leading comma; every
                            ' later column adds its own comma before its name and placeholder.
                            .Parameters.AddWithValue("@TxnID", Item.TxnID)
                            strColumns = strColumns & "TxnID"
                            strValues = strValues & "@TxnID"
                        End If

                        If Not Item.TimeCreated = "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Item.TimeCreated))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If

                        If Not Item.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Item.TimeModified))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If

                        If Not Item.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", Item.EditSequence)
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If

                        If Not Item.TxnNumber = "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(Item.TxnNumber))
                            strColumns = strColumns & ",TxnNumber"
                            strValues = strValues & ",@TxnNumber"
                        End If

                        If Not Item.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(Item.TxnDate))
                            strColumns = strColumns & ",TxnDate"
                            strValues = strValues & ",@TxnDate"
                        End If

                        If Not Item.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", Item.RefNumber)
                            strColumns = strColumns & ",RefNumber"
                            strValues = strValues & ",@RefNumber"
                        End If

                        If Not Item.FromInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", Item.FromInvSiteRef_ListID)
                            strColumns = strColumns & ",FromInvSiteRef_ListID"
                            strValues = strValues & ",@FromInvSiteRef_ListID"
                        End If

                        If Not Item.FromInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", Item.FromInvSiteRef_FullName)
                            strColumns = strColumns & ",FromInvSiteRef_FullName"
                            strValues = strValues & ",@FromInvSiteRef_FullName"
                        End If

                        If Not Item.ToInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", Item.ToInvSiteRef_ListID)
                            strColumns = strColumns & ",ToInvSiteRef_ListID"
                            strValues = strValues & ",@ToInvSiteRef_ListID"
                        End If

                        If Not Item.ToInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", Item.ToInvSiteRef_FullName)
                            strColumns = strColumns & ",ToInvSiteRef_FullName"
                            strValues = strValues & ",@ToInvSiteRef_FullName"
                        End If

                        If Not Item.FromInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", Item.FromInvSiteLocRef_ListID)
                            strColumns = strColumns & ",FromInvSiteLocRef_ListID"
                            strValues = strValues & ",@FromInvSiteLocRef_ListID"
                        End If

                        If Not Item.FromInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", Item.FromInvSiteLocRef_FullName)
                            strColumns = strColumns & ",FromInvSiteLocRef_FullName"
                            strValues = strValues & ",@FromInvSiteLocRef_FullName"
                        End If

                        If Not Item.ToInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", Item.ToInvSiteLocRef_ListID)
                            strColumns = strColumns & ",ToInvSiteLocRef_ListID"
                            strValues = strValues & ",@ToInvSiteLocRef_ListID"
                        End If

                        If Not Item.ToInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", Item.ToInvSiteLocRef_FullName)
                            strColumns = strColumns & ",ToInvSiteLocRef_FullName"
                            strValues = strValues & ",@ToInvSiteLocRef_FullName"
                        End If

                        If Not Item.Memo = "" Then
                            .Parameters.AddWithValue("@FooMemo", Item.Memo)
                            strColumns = strColumns & ",[Memo]"
                            strValues = strValues & ",@FooMemo"
                        End If

                        If Not Item.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", Item.ExternalGUID)
                            strColumns = strColumns & ",ExternalGUID"
                            strValues = strValues & ",@ExternalGUID"
                        End If

                        If Not Item.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", Item.UserData)
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        ' Example: with only TxnID, TxnDate and RefNumber set, this yields INSERT
                        ' INTO transferinventory ( TxnID,TxnDate,RefNumber ) VALUES (
                        ' @TxnID,@TxnDate,@RefNumber ).
                        strSqlStatement = strSqlStatement & strColumns & " ) VALUES ( " & strValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSqlStatement
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception

                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & Item.TxnID & ". " & strSqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, Item.TxnID, Nothing)
            End Try
        Next

        ' Line rows are handled in a separate pass after every header in the list has been
        ' written, one transfer at a time.
        If gSupportSubTablesPopulate Then
            For Each Item In _transferInventoryList
                ' Headers with no parsed lines get only the delete, in the Else branch below, so
                ' any line rows they already have in the database are removed.
                If Item.transferInventoryLineRetList.Count > 0 Then
                    ' Runs without an explicit transaction: an exception during the inserts leaves
                    ' the delete and any lines already inserted in place, the Catch logs it, and
                    ' the loop moves to the next transfer.
                    Try
                        If gCancel = True Then 'This if statement is mandatory
                            RaiseEvent CancelEvent() 'This Event Raising is mandatory
                            Exit Sub 'This is mandatory
                        End If
                        ' Deleting before inserting makes the stored lines match the parsed ones
                        ' exactly, so a line no longer in the reply does not remain in the table.
                        DeleteChildRecordFromDB("transferinventorylineret", Item.TxnID)
                        RaiseEvent StatusEvent("Sending to database: TransferInventoryLineRet")
                        Dim rowcount As Int64 = 0
                        Dim rowTotal As Int64 = Item.transferInventoryLineRetList.Count

                        For Each subItem In Item.transferInventoryLineRetList
                            rowcount = rowcount + 1
                            ' Line progress restarts at 1 for each transfer and counts against
                            ' that transfer's own line total.
                            RaiseEvent RecordEvent(rowcount, rowTotal)
                            strColumns = ""
                            strValues = ""
                            strSqlStatement = "INSERT INTO transferinventorylineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                If Not subItem.TxnLineID = "" Then
                                    .Parameters.AddWithValue("@TxnLineID", subItem.TxnLineID)
                                    strColumns = strColumns & "TxnLineID"
                                    strValues = strValues & "@TxnLineID"
                                End If

                                If Not subItem.ItemRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", subItem.ItemRef_ListID)
                                    strColumns = strColumns & ",ItemRef_ListID"
                                    strValues = strValues & ",@ItemRef_ListID"
                                End If

                                If Not subItem.ItemRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", subItem.ItemRef_FullName)
                                    strColumns = strColumns & ",ItemRef_FullName"
                                    strValues = strValues & ",@ItemRef_FullName"
                                End If

                                If Not subItem.QuantityTransferred = "" Then
                                    ' InvariantCulture fixes the decimal separator to '.', so
                                    ' "2.5" converts to 2.5 even on a machine whose regional
                                    ' settings use ','. The date fields above go through
                                    ' Convert.ToDateTime without a culture and follow the
                                    ' machine's settings.
                                    .Parameters.AddWithValue("@QuantityTransferred", Convert.ToDecimal(subItem.QuantityTransferred, Globalization.CultureInfo.InvariantCulture))
                                    strColumns = strColumns & ",QuantityTransferred"
                                    strValues = strValues & ",@QuantityTransferred"
                                End If

                                If Not subItem.SerialNumber = "" Then
                                    .Parameters.AddWithValue("@SerialNumber", subItem.SerialNumber)
                                    strColumns = strColumns & ",SerialNumber"
                                    strValues = strValues & ",@SerialNumber"
                                End If

                                If Not subItem.LotNumber = "" Then
                                    .Parameters.AddWithValue("@LotNumber", subItem.LotNumber)
                                    strColumns = strColumns & ",LotNumber"
                                    strValues = strValues & ",@LotNumber"
                                End If

                                If Not subItem.FromInvSiteLocRef_ListID = "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", subItem.FromInvSiteLocRef_ListID)
                                    strColumns = strColumns & ",FromInvSiteLocRef_ListID"
                                    strValues = strValues & ",@FromInvSiteLocRef_ListID"
                                End If

                                If Not subItem.FromInvSiteLocRef_FullName = "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", subItem.FromInvSiteLocRef_FullName)
                                    strColumns = strColumns & ",FromInvSiteLocRef_FullName"
                                    strValues = strValues & ",@FromInvSiteLocRef_FullName"
                                End If

                                If Not subItem.ToInvSiteLocRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", subItem.ToInvSiteLocRef_ListID)
                                    strColumns = strColumns & ",ToInvSiteLocRef_ListID"
                                    strValues = strValues & ",@ToInvSiteLocRef_ListID"
                                End If

                                If Not subItem.ToInvSiteLocRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", subItem.ToInvSiteLocRef_FullName)
                                    strColumns = strColumns & ",ToInvSiteLocRef_FullName"
                                    strValues = strValues & ",@ToInvSiteLocRef_FullName"
                                End If

                                If Not subItem.PARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", subItem.PARENT_IDKEY)
                                    strColumns = strColumns & ",PARENT_IDKEY"
                                    strValues = strValues & ",@PARENT_IDKEY"
                                End If

                                ' SeqNum -1 is treated as unset. Lines parsed by
                                ' WalkTransferInventoryRet get 1, 2, 3 in reply order, so they
                                ' always pass this check; the value is bound as a string.
                                If Not subItem.SeqNum = -1 Then
                                    .Parameters.AddWithValue("@SeqNum", subItem.SeqNum.ToString)
                                    strColumns = strColumns & ",SeqNum"
                                    strValues = strValues & ",@SeqNum"
                                End If

                                strSqlStatement = strSqlStatement & strColumns & " ) VALUES ( " & strValues & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = strSqlStatement
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Next

                    Catch ex As Exception

                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & Item.TxnID & ". " & strSqlStatement & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, Item.TxnID, Nothing)
                    End Try
                Else
                    DeleteChildRecordFromDB("transferinventorylineret", Item.TxnID)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writer for SQL Server, also used for Azure. Same shape as the Access routine: COUNT(*)
    ''' lookup by TxnID, UPDATE or INSERT built from non-empty fields, per-item error handling, and
    ''' a second pass for line rows. SqlClient binds parameters by name, so each name must match its
    ''' placeholder in the text while the Add order does not matter. The line pass wraps each
    ''' transfer's delete and inserts in a transaction.
    ''' </summary>
    Private Sub SQLServerPopulate(_transferInventoryList As List(Of TransferInventory))
        Dim strSqlStatement As String = ""
        Dim Sql As String = ""
        Dim strColumns As String = ""
        Dim strValues As String = ""
        Dim RecordCount As Object = 0


        For Each Item In _transferInventoryList
            Try

                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Exit Sub 'This is mandatory
                End If

                gRecordSent = gRecordSent + 1

                strSqlStatement = ""
                'Test the presence of a record

                RaiseEvent StatusEvent("Sending to database: TransferInventory")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' With none of the three conditions true (for example gAppendData "del",
                ' gSupportUserDataField off and no refresh running) no SELECT runs and every item
                ' goes to INSERT.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    Sql = "SELECT COUNT(*) FROM transferinventory WHERE TxnID = @TxnID"
                    commandSQL = New SqlCommand(Sql, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", If(Item.TxnID, ""))
                    RecordCount = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If
                If RecordCount > 0 Then
                    'Run a SQL statement
                    '*********************************************
                    'Here comes the update or the delete to avoid duplicate
                    '*********************************************
                    strSqlStatement = "UPDATE transferinventory Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' Same comma rule as the Access UPDATE: the first SET clause has no
                        ' leading comma, and the Replace below strips the one left behind when
                        ' TimeCreated is empty.
                        If Not Item.TimeCreated = "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Item.TimeCreated))
                            strSqlStatement = strSqlStatement & "TimeCreated=@TimeCreated"
                        End If

                        If Not Item.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Item.TimeModified))
                            strSqlStatement = strSqlStatement & ",TimeModified=@TimeModified"
                        End If

                        If Not Item.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", Item.EditSequence)
                            strSqlStatement = strSqlStatement & ",EditSequence=@EditSequence"
                        End If

                        If Not Item.TxnNumber = "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(Item.TxnNumber))
                            strSqlStatement = strSqlStatement & ",TxnNumber=@TxnNumber"
                        End If

                        If Not Item.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(Item.TxnDate))
                            strSqlStatement = strSqlStatement & ",TxnDate=@TxnDate"
                        End If

                        If Not Item.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", Item.RefNumber)
                            strSqlStatement = strSqlStatement & ",RefNumber=@RefNumber"
                        End If

                        If Not Item.FromInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", Item.FromInvSiteRef_ListID)
                            strSqlStatement = strSqlStatement & ",FromInvSiteRef_ListID=@FromInvSiteRef_ListID"
                        End If

                        If Not Item.FromInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", Item.FromInvSiteRef_FullName)
                            strSqlStatement = strSqlStatement & ",FromInvSiteRef_FullName=@FromInvSiteRef_FullName"
                        End If

                        If Not Item.ToInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", Item.ToInvSiteRef_ListID)
                            strSqlStatement = strSqlStatement & ",ToInvSiteRef_ListID=@ToInvSiteRef_ListID"
                        End If

                        If Not Item.ToInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", Item.ToInvSiteRef_FullName)
                            strSqlStatement = strSqlStatement & ",ToInvSiteRef_FullName=@ToInvSiteRef_FullName"
                        End If

                        If Not Item.FromInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", Item.FromInvSiteLocRef_ListID)
                            strSqlStatement = strSqlStatement & ",FromInvSiteLocRef_ListID=@FromInvSiteLocRef_ListID"
                        End If

                        If Not Item.FromInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", Item.FromInvSiteLocRef_FullName)
                            strSqlStatement = strSqlStatement & ",FromInvSiteLocRef_FullName=@FromInvSiteLocRef_FullName"
                        End If

                        If Not Item.ToInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", Item.ToInvSiteLocRef_ListID)
                            strSqlStatement = strSqlStatement & ",ToInvSiteLocRef_ListID=@ToInvSiteLocRef_ListID"
                        End If

                        If Not Item.ToInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", Item.ToInvSiteLocRef_FullName)
                            strSqlStatement = strSqlStatement & ",ToInvSiteLocRef_FullName=@ToInvSiteLocRef_FullName"
                        End If

                        If Not Item.Memo = "" Then
                            .Parameters.AddWithValue("@FooMemo", Item.Memo)
                            ' [Memo] uses SQL Server's bracket quoting; SqlClient matches the
                            ' parameter to its placeholder by the name @FooMemo.
                            strSqlStatement = strSqlStatement & ",[Memo]=@FooMemo"
                        End If

                        If Not Item.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", Item.ExternalGUID)
                            strSqlStatement = strSqlStatement & ",ExternalGUID=@ExternalGUID"
                        End If

                        .Parameters.AddWithValue("@LSData", "")
                        strSqlStatement = strSqlStatement & ",LSData=@LSData"

                        If Not Item.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", Item.UserData)
                            strSqlStatement = strSqlStatement & ",UserData=@UserData"
                        End If

                        'WHERE CLAUSE-------------------------------
                        .Parameters.AddWithValue("@TxnID", If(Item.TxnID, ""))
                        strSqlStatement = strSqlStatement & " WHERE TxnID=@TxnID"
                        ' Example: with TimeCreated empty and only TimeModified and EditSequence
                        ' set, the text before this line is "UPDATE transferinventory Set
                        ' ,TimeModified=@TimeModified,EditSequence=@EditSequence,LSData=@LSData
                        ' WHERE TxnID=@TxnID", and afterwards the comma after Set is gone. LSData
                        ' is always present, so the SET list is never empty.
                        strSqlStatement = strSqlStatement.Replace("UPDATE transferinventory Set ,", "UPDATE transferinventory Set ")
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSqlStatement
                    End With
                    'Run a SQL statement
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strColumns = ""
                    strValues = ""
                    strSqlStatement = "INSERT INTO transferinventory ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        'The primary key in the table to test and see if it exists or not-----------------
                        If Not Item.TxnID = "" Then
                            .Parameters.AddWithValue("@TxnID", Item.TxnID)
                            strColumns = strColumns & "TxnID"
                            strValues = strValues & "@TxnID"
                        End If

                        If Not Item.TimeCreated = "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Item.TimeCreated))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If

                        If Not Item.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Item.TimeModified))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If

                        If Not Item.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", Item.EditSequence)
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If

                        If Not Item.TxnNumber = "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(Item.TxnNumber))
                            strColumns = strColumns & ",TxnNumber"
                            strValues = strValues & ",@TxnNumber"
                        End If

                        If Not Item.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(Item.TxnDate))
                            strColumns = strColumns & ",TxnDate"
                            strValues = strValues & ",@TxnDate"
                        End If

                        If Not Item.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", Item.RefNumber)
                            strColumns = strColumns & ",RefNumber"
                            strValues = strValues & ",@RefNumber"
                        End If

                        If Not Item.FromInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", Item.FromInvSiteRef_ListID)
                            strColumns = strColumns & ",FromInvSiteRef_ListID"
                            strValues = strValues & ",@FromInvSiteRef_ListID"
                        End If

                        If Not Item.FromInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", Item.FromInvSiteRef_FullName)
                            strColumns = strColumns & ",FromInvSiteRef_FullName"
                            strValues = strValues & ",@FromInvSiteRef_FullName"
                        End If

                        If Not Item.ToInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", Item.ToInvSiteRef_ListID)
                            strColumns = strColumns & ",ToInvSiteRef_ListID"
                            strValues = strValues & ",@ToInvSiteRef_ListID"
                        End If

                        If Not Item.ToInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", Item.ToInvSiteRef_FullName)
                            strColumns = strColumns & ",ToInvSiteRef_FullName"
                            strValues = strValues & ",@ToInvSiteRef_FullName"
                        End If

                        If Not Item.FromInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", Item.FromInvSiteLocRef_ListID)
                            strColumns = strColumns & ",FromInvSiteLocRef_ListID"
                            strValues = strValues & ",@FromInvSiteLocRef_ListID"
                        End If

                        If Not Item.FromInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", Item.FromInvSiteLocRef_FullName)
                            strColumns = strColumns & ",FromInvSiteLocRef_FullName"
                            strValues = strValues & ",@FromInvSiteLocRef_FullName"
                        End If

                        If Not Item.ToInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", Item.ToInvSiteLocRef_ListID)
                            strColumns = strColumns & ",ToInvSiteLocRef_ListID"
                            strValues = strValues & ",@ToInvSiteLocRef_ListID"
                        End If

                        If Not Item.ToInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", Item.ToInvSiteLocRef_FullName)
                            strColumns = strColumns & ",ToInvSiteLocRef_FullName"
                            strValues = strValues & ",@ToInvSiteLocRef_FullName"
                        End If

                        If Not Item.Memo = "" Then
                            .Parameters.AddWithValue("@FooMemo", Item.Memo)
                            strColumns = strColumns & ",[Memo]"
                            strValues = strValues & ",@FooMemo"
                        End If

                        If Not Item.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", Item.ExternalGUID)
                            strColumns = strColumns & ",ExternalGUID"
                            strValues = strValues & ",@ExternalGUID"
                        End If

                        If Not Item.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", Item.UserData)
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        ' Columns and placeholders are built in matching order; a column added to
                        ' one string must be added to the other at the same position.
                        strSqlStatement = strSqlStatement & strColumns & " ) VALUES ( " & strValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSqlStatement
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception

                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The log line carries the statement text and the TxnID, but not the parameter
                ' values.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & Item.TxnID & ". " & strSqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, Item.TxnID, Nothing)
            End Try
        Next


        If gSupportSubTablesPopulate Then
            For Each Item In _transferInventoryList
                ' A transfer whose parsed line list is empty goes to the Else branch, where only
                ' the delete runs, so it ends with no stored lines.
                If Item.transferInventoryLineRetList.Count > 0 Then
                    Try
                        If gCancel = True Then 'This if statement is mandatory
                            RaiseEvent CancelEvent() 'This Event Raising is mandatory
                            Exit Sub 'This is mandatory
                        End If
                        ' The delete and the inserts of one transfer run in one transaction, so a
                        ' failing line leaves the stored lines as they were.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        DeleteChildRecordFromDB("transferinventorylineret", Item.TxnID)
                        RaiseEvent StatusEvent("Sending to database: TransferInventoryLineRet")
                        Dim rowcount As Int64 = 0
                        Dim rowTotal As Int64 = Item.transferInventoryLineRetList.Count

                        For Each subItem In Item.transferInventoryLineRetList
                            rowcount = rowcount + 1
                            RaiseEvent RecordEvent(rowcount, rowTotal)
                            strColumns = ""
                            strValues = ""
                            strSqlStatement = "INSERT INTO transferinventorylineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                If Not subItem.TxnLineID = "" Then
                                    .Parameters.AddWithValue("@TxnLineID", subItem.TxnLineID)
                                    strColumns = strColumns & "TxnLineID"
                                    strValues = strValues & "@TxnLineID"
                                End If

                                If Not subItem.ItemRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", subItem.ItemRef_ListID)
                                    strColumns = strColumns & ",ItemRef_ListID"
                                    strValues = strValues & ",@ItemRef_ListID"
                                End If

                                If Not subItem.ItemRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", subItem.ItemRef_FullName)
                                    strColumns = strColumns & ",ItemRef_FullName"
                                    strValues = strValues & ",@ItemRef_FullName"
                                End If

                                If Not subItem.QuantityTransferred = "" Then
                                    .Parameters.AddWithValue("@QuantityTransferred", Convert.ToDecimal(subItem.QuantityTransferred, Globalization.CultureInfo.InvariantCulture))
                                    strColumns = strColumns & ",QuantityTransferred"
                                    strValues = strValues & ",@QuantityTransferred"
                                End If

                                If Not subItem.SerialNumber = "" Then
                                    .Parameters.AddWithValue("@SerialNumber", subItem.SerialNumber)
                                    strColumns = strColumns & ",SerialNumber"
                                    strValues = strValues & ",@SerialNumber"
                                End If

                                If Not subItem.LotNumber = "" Then
                                    .Parameters.AddWithValue("@LotNumber", subItem.LotNumber)
                                    strColumns = strColumns & ",LotNumber"
                                    strValues = strValues & ",@LotNumber"
                                End If

                                If Not subItem.FromInvSiteLocRef_ListID = "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", subItem.FromInvSiteLocRef_ListID)
                                    strColumns = strColumns & ",FromInvSiteLocRef_ListID"
                                    strValues = strValues & ",@FromInvSiteLocRef_ListID"
                                End If

                                If Not subItem.FromInvSiteLocRef_FullName = "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", subItem.FromInvSiteLocRef_FullName)
                                    strColumns = strColumns & ",FromInvSiteLocRef_FullName"
                                    strValues = strValues & ",@FromInvSiteLocRef_FullName"
                                End If

                                If Not subItem.ToInvSiteLocRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", subItem.ToInvSiteLocRef_ListID)
                                    strColumns = strColumns & ",ToInvSiteLocRef_ListID"
                                    strValues = strValues & ",@ToInvSiteLocRef_ListID"
                                End If

                                If Not subItem.ToInvSiteLocRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", subItem.ToInvSiteLocRef_FullName)
                                    strColumns = strColumns & ",ToInvSiteLocRef_FullName"
                                    strValues = strValues & ",@ToInvSiteLocRef_FullName"
                                End If

                                If Not subItem.PARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", subItem.PARENT_IDKEY)
                                    strColumns = strColumns & ",PARENT_IDKEY"
                                    strValues = strValues & ",@PARENT_IDKEY"
                                End If

                                If Not subItem.SeqNum = -1 Then
                                    .Parameters.AddWithValue("@SeqNum", subItem.SeqNum.ToString)
                                    strColumns = strColumns & ",SeqNum"
                                    strValues = strValues & ",@SeqNum"
                                End If

                                strSqlStatement = strSqlStatement & strColumns & " ) VALUES ( " & strValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = strSqlStatement
                            End With
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' COMMIT runs only after every line of this transfer was inserted; an
                        ' exception earlier skips it and goes to the Catch.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception

                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The rollback is requested before logging, and the loop then continues
                        ' with the next transfer.
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & Item.TxnID & ". " & strSqlStatement & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, Item.TxnID, Nothing)
                    End Try
                Else
                    DeleteChildRecordFromDB("transferinventorylineret", Item.TxnID)
                End If
            Next
        End If
    End Sub

    Private Sub MySQLServerPopulate(_transferInventoryList As List(Of TransferInventory))
        Dim strSqlStatement As String = ""
        Dim Sql As String = ""
        Dim strColumns As String = ""
        Dim strValues As String = ""
        Dim RecordCount As Object = 0

        For Each Item In _transferInventoryList
            Try
                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Exit Sub 'This is mandatory
                End If
                gRecordSent = gRecordSent + 1

                strSqlStatement = ""
                'Test the presence of a record
                RaiseEvent StatusEvent("Sending to database: TransferInventory")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Same lookup rule: it does not change within a call, so it runs for every item or for
                ' none.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    Sql = "SELECT COUNT(*) FROM transferinventory WHERE TxnID = @TxnID"
                    commandMySQL = New MySqlCommand(Sql, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(Item.TxnID, ""))
                    RecordCount = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If
                ' MySQL returns COUNT(*) as a 64-bit integer; the late-bound comparison with 0
                ' accepts it without conversion.
                If RecordCount > 0 Then
                    'Run a SQL statement
                    '*********************************************
                    'Here comes the update or the delete to avoid duplicate
                    '*********************************************
                    strSqlStatement = "UPDATE transferinventory Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If Not Item.TimeCreated = "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Item.TimeCreated))
                            strSqlStatement = strSqlStatement & "TimeCreated=@TimeCreated"
                        End If

                        If Not Item.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Item.TimeModified))
                            strSqlStatement = strSqlStatement & ",TimeModified=@TimeModified"
                        End If

                        If Not Item.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", Item.EditSequence)
                            strSqlStatement = strSqlStatement & ",EditSequence=@EditSequence"
                        End If

                        If Not Item.TxnNumber = "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(Item.TxnNumber))
                            strSqlStatement = strSqlStatement & ",TxnNumber=@TxnNumber"
                        End If

                        If Not Item.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(Item.TxnDate))
                            strSqlStatement = strSqlStatement & ",TxnDate=@TxnDate"
                        End If

                        If Not Item.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", Item.RefNumber)
                            strSqlStatement = strSqlStatement & ",RefNumber=@RefNumber"
                        End If

                        If Not Item.FromInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", Item.FromInvSiteRef_ListID)
                            strSqlStatement = strSqlStatement & ",FromInvSiteRef_ListID=@FromInvSiteRef_ListID"
                        End If

                        If Not Item.FromInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", Item.FromInvSiteRef_FullName)
                            strSqlStatement = strSqlStatement & ",FromInvSiteRef_FullName=@FromInvSiteRef_FullName"
                        End If

                        If Not Item.ToInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", Item.ToInvSiteRef_ListID)
                            strSqlStatement = strSqlStatement & ",ToInvSiteRef_ListID=@ToInvSiteRef_ListID"
                        End If

                        If Not Item.ToInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", Item.ToInvSiteRef_FullName)
                            strSqlStatement = strSqlStatement & ",ToInvSiteRef_FullName=@ToInvSiteRef_FullName"
                        End If

                        If Not Item.FromInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", Item.FromInvSiteLocRef_ListID)
                            strSqlStatement = strSqlStatement & ",FromInvSiteLocRef_ListID=@FromInvSiteLocRef_ListID"
                        End If

                        If Not Item.FromInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", Item.FromInvSiteLocRef_FullName)
                            strSqlStatement = strSqlStatement & ",FromInvSiteLocRef_FullName=@FromInvSiteLocRef_FullName"
                        End If

                        If Not Item.ToInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", Item.ToInvSiteLocRef_ListID)
                            strSqlStatement = strSqlStatement & ",ToInvSiteLocRef_ListID=@ToInvSiteLocRef_ListID"
                        End If

                        If Not Item.ToInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", Item.ToInvSiteLocRef_FullName)
                            strSqlStatement = strSqlStatement & ",ToInvSiteLocRef_FullName=@ToInvSiteLocRef_FullName"
                        End If

                        If Not Item.Memo = "" Then
                            ' Memo is not a reserved word in MySQL, so the column and parameter
                            ' keep the plain name here.
                            .Parameters.AddWithValue("@Memo", Item.Memo)
                            strSqlStatement = strSqlStatement & ",Memo=@Memo"
                        End If

                        If Not Item.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", Item.ExternalGUID)
                            strSqlStatement = strSqlStatement & ",ExternalGUID=@ExternalGUID"
                        End If

                        .Parameters.AddWithValue("@LSData", "")
                        strSqlStatement = strSqlStatement & ",LSData=@LSData"

                        If Not Item.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", Item.UserData)
                            strSqlStatement = strSqlStatement & ",UserData=@UserData"
                        End If

                        'WHERE CLAUSE-------------------------------
                        .Parameters.AddWithValue("@TxnID", If(Item.TxnID, ""))
                        strSqlStatement = strSqlStatement & " WHERE TxnID=@TxnID"
                        strSqlStatement = strSqlStatement.Replace("UPDATE transferinventory Set ,", "UPDATE transferinventory Set ")
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSqlStatement
                    End With
                    'Run a SQL statement
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strColumns = ""
                    strValues = ""
                    strSqlStatement = "INSERT INTO transferinventory ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        'The primary key in the table to test and see if it exists or not-----------------
                        If Not Item.TxnID = "" Then
                            .Parameters.AddWithValue("@TxnID", Item.TxnID)
                            strColumns = strColumns & "TxnID"
                            strValues = strValues & "@TxnID"
                        End If

                        If Not Item.TimeCreated = "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Item.TimeCreated))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If

                        If Not Item.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Item.TimeModified))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If

                        If Not Item.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", Item.EditSequence)
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If

                        If Not Item.TxnNumber = "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(Item.TxnNumber))
                            strColumns = strColumns & ",TxnNumber"
                            strValues = strValues & ",@TxnNumber"
                        End If

                        If Not Item.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(Item.TxnDate))
                            strColumns = strColumns & ",TxnDate"
                            strValues = strValues & ",@TxnDate"
                        End If

                        If Not Item.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", Item.RefNumber)
                            strColumns = strColumns & ",RefNumber"
                            strValues = strValues & ",@RefNumber"
                        End If

                        If Not Item.FromInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", Item.FromInvSiteRef_ListID)
                            strColumns = strColumns & ",FromInvSiteRef_ListID"
                            strValues = strValues & ",@FromInvSiteRef_ListID"
                        End If

                        If Not Item.FromInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", Item.FromInvSiteRef_FullName)
                            strColumns = strColumns & ",FromInvSiteRef_FullName"
                            strValues = strValues & ",@FromInvSiteRef_FullName"
                        End If

                        If Not Item.ToInvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", Item.ToInvSiteRef_ListID)
                            strColumns = strColumns & ",ToInvSiteRef_ListID"
                            strValues = strValues & ",@ToInvSiteRef_ListID"
                        End If

                        If Not Item.ToInvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", Item.ToInvSiteRef_FullName)
                            strColumns = strColumns & ",ToInvSiteRef_FullName"
                            strValues = strValues & ",@ToInvSiteRef_FullName"
                        End If

                        If Not Item.FromInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", Item.FromInvSiteLocRef_ListID)
                            strColumns = strColumns & ",FromInvSiteLocRef_ListID"
                            strValues = strValues & ",@FromInvSiteLocRef_ListID"
                        End If

                        If Not Item.FromInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", Item.FromInvSiteLocRef_FullName)
                            strColumns = strColumns & ",FromInvSiteLocRef_FullName"
                            strValues = strValues & ",@FromInvSiteLocRef_FullName"
                        End If

                        If Not Item.ToInvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", Item.ToInvSiteLocRef_ListID)
                            strColumns = strColumns & ",ToInvSiteLocRef_ListID"
                            strValues = strValues & ",@ToInvSiteLocRef_ListID"
                        End If

                        If Not Item.ToInvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", Item.ToInvSiteLocRef_FullName)
                            strColumns = strColumns & ",ToInvSiteLocRef_FullName"
                            strValues = strValues & ",@ToInvSiteLocRef_FullName"
                        End If

                        If Not Item.Memo = "" Then
                            .Parameters.AddWithValue("@Memo", Item.Memo)
                            strColumns = strColumns & ",Memo"
                            strValues = strValues & ",@Memo"
                        End If

                        If Not Item.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", Item.ExternalGUID)
                            strColumns = strColumns & ",ExternalGUID"
                            strValues = strValues & ",@ExternalGUID"
                        End If

                        If Not Item.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", Item.UserData)
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        strSqlStatement = strSqlStatement & strColumns & " ) VALUES ( " & strValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSqlStatement
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception

                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & Item.TxnID & ". " & strSqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, Item.TxnID, Nothing)
            End Try
        Next

        If gSupportSubTablesPopulate Then
            For Each Item In _transferInventoryList
                If Item.transferInventoryLineRetList.Count > 0 Then
                    Try
                        If gCancel = True Then 'This if statement is mandatory
                            RaiseEvent CancelEvent() 'This Event Raising is mandatory
                            Exit Sub 'This is mandatory
                        End If
                        ' The delete and the inserts of one transfer run in one transaction, so a
                        ' failing line leaves the stored lines as they were.
                        ExecMySQLTxnText("START TRANSACTION")
                        DeleteChildRecordFromDB("transferinventorylineret", Item.TxnID)
                        RaiseEvent StatusEvent("Sending to database: TransferInventoryLineRet")
                        Dim rowcount As Int64 = 0
                        Dim rowTotal As Int64 = Item.transferInventoryLineRetList.Count

                        For Each subItem In Item.transferInventoryLineRetList
                            rowcount = rowcount + 1
                            RaiseEvent RecordEvent(rowcount, rowTotal)
                            strColumns = ""
                            strValues = ""
                            strSqlStatement = "INSERT INTO transferinventorylineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                If Not subItem.TxnLineID = "" Then
                                    .Parameters.AddWithValue("@TxnLineID", subItem.TxnLineID)
                                    strColumns = strColumns & "TxnLineID"
                                    strValues = strValues & "@TxnLineID"
                                End If

                                If Not subItem.ItemRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", subItem.ItemRef_ListID)
                                    strColumns = strColumns & ",ItemRef_ListID"
                                    strValues = strValues & ",@ItemRef_ListID"
                                End If

                                If Not subItem.ItemRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", subItem.ItemRef_FullName)
                                    strColumns = strColumns & ",ItemRef_FullName"
                                    strValues = strValues & ",@ItemRef_FullName"
                                End If

                                If Not subItem.QuantityTransferred = "" Then
                                    .Parameters.AddWithValue("@QuantityTransferred", Convert.ToDecimal(subItem.QuantityTransferred, Globalization.CultureInfo.InvariantCulture))
                                    strColumns = strColumns & ",QuantityTransferred"
                                    strValues = strValues & ",@QuantityTransferred"
                                End If

                                If Not subItem.SerialNumber = "" Then
                                    .Parameters.AddWithValue("@SerialNumber", subItem.SerialNumber)
                                    strColumns = strColumns & ",SerialNumber"
                                    strValues = strValues & ",@SerialNumber"
                                End If

                                If Not subItem.LotNumber = "" Then
                                    .Parameters.AddWithValue("@LotNumber", subItem.LotNumber)
                                    strColumns = strColumns & ",LotNumber"
                                    strValues = strValues & ",@LotNumber"
                                End If

                                If Not subItem.FromInvSiteLocRef_ListID = "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", subItem.FromInvSiteLocRef_ListID)
                                    strColumns = strColumns & ",FromInvSiteLocRef_ListID"
                                    strValues = strValues & ",@FromInvSiteLocRef_ListID"
                                End If

                                If Not subItem.FromInvSiteLocRef_FullName = "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", subItem.FromInvSiteLocRef_FullName)
                                    strColumns = strColumns & ",FromInvSiteLocRef_FullName"
                                    strValues = strValues & ",@FromInvSiteLocRef_FullName"
                                End If

                                If Not subItem.ToInvSiteLocRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", subItem.ToInvSiteLocRef_ListID)
                                    strColumns = strColumns & ",ToInvSiteLocRef_ListID"
                                    strValues = strValues & ",@ToInvSiteLocRef_ListID"
                                End If

                                If Not subItem.ToInvSiteLocRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", subItem.ToInvSiteLocRef_FullName)
                                    strColumns = strColumns & ",ToInvSiteLocRef_FullName"
                                    strValues = strValues & ",@ToInvSiteLocRef_FullName"
                                End If

                                If Not subItem.PARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", subItem.PARENT_IDKEY)
                                    strColumns = strColumns & ",PARENT_IDKEY"
                                    strValues = strValues & ",@PARENT_IDKEY"
                                End If

                                If Not subItem.SeqNum = -1 Then
                                    .Parameters.AddWithValue("@SeqNum", subItem.SeqNum.ToString)
                                    strColumns = strColumns & ",SeqNum"
                                    strValues = strValues & ",@SeqNum"
                                End If

                                strSqlStatement = strSqlStatement & strColumns & " ) VALUES ( " & strValues & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = strSqlStatement
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next
                        ' COMMIT is reached only when every line of this transfer was inserted;
                        ' otherwise the Catch calls RollbackMySQLTxn.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception

                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & Item.TxnID & ". " & strSqlStatement & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, Item.TxnID, Nothing)
                    End Try
                Else
                    DeleteChildRecordFromDB("transferinventorylineret", Item.TxnID)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Oracle writer. Placeholders use the colon form (:TxnID) and parameters are OracleParameter
    ''' objects named without the colon. OracleCommand binds by position unless BindByName is set,
    ''' which it is not here, so parameters must be added in placeholder order, as with OleDb.
    ''' TxnNumber is bound as the string from the reply, and the line pass runs without an explicit
    ''' transaction.
    ''' </summary>
    Private Sub OraclePopulate(_transferInventoryList As List(Of TransferInventory))
        Dim strSqlStatement As String = ""
        Dim Sql As String = ""
        Dim strColumns As String = ""
        Dim strValues As String = ""
        Dim RecordCount As Object = 0

        For Each Item In _transferInventoryList
            Try
                If gCancel = True Then 'This if statement is mandatory
                    RaiseEvent CancelEvent() 'This Event Raising is mandatory
                    Exit Sub 'This is mandatory
                End If 'This if statement is mandatory
                gRecordSent = gRecordSent + 1

                strSqlStatement = ""
                'Test the presence of a record
                RaiseEvent StatusEvent("Sending to database: TransferInventory")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) comes back from Oracle as a NUMBER, which the provider returns as a
                    ' Decimal; the late-bound comparison with 0 accepts that too.
                    Sql = "SELECT COUNT(*) FROM transferinventory WHERE TxnID = :TxnID"
                    commandOracle = New OracleCommand(Sql, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", If(Item.TxnID, "")))
                    RecordCount = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If
                If RecordCount > 0 Then
                    'Run a SQL statement
                    '*********************************************
                    'Here comes the update or the delete to avoid duplicate
                    '*********************************************
                    strSqlStatement = "UPDATE transferinventory Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If Not Item.TimeCreated = "" Then
                            ' The parameter name has no colon; the colon belongs only to the
                            ' placeholder in the SQL text.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(Item.TimeCreated)))
                            strSqlStatement = strSqlStatement & "TimeCreated=:TimeCreated"
                        End If

                        If Not Item.TimeModified = "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(Item.TimeModified)))
                            strSqlStatement = strSqlStatement & ",TimeModified=:TimeModified"
                        End If

                        If Not Item.EditSequence = "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", Item.EditSequence))
                            strSqlStatement = strSqlStatement & ",EditSequence=:EditSequence"
                        End If

                        If Not Item.TxnNumber = "" Then
                            ' Unlike the other providers, TxnNumber is not parsed to Integer here;
                            ' the string read from the reply is bound and converted by Oracle.
                            .Parameters.Add(New OracleParameter("TxnNumber", Item.TxnNumber))
                            strSqlStatement = strSqlStatement & ",TxnNumber=:TxnNumber"
                        End If

                        If Not Item.TxnDate = "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(Item.TxnDate)))
                            strSqlStatement = strSqlStatement & ",TxnDate=:TxnDate"
                        End If

                        If Not Item.RefNumber = "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", Item.RefNumber))
                            strSqlStatement = strSqlStatement & ",RefNumber=:RefNumber"
                        End If

                        If Not Item.FromInvSiteRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteRef_ListID", Item.FromInvSiteRef_ListID))
                            strSqlStatement = strSqlStatement & ",FromInvSiteRef_ListID=:FromInvSiteRef_ListID"
                        End If

                        If Not Item.FromInvSiteRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteRef_FullName", Item.FromInvSiteRef_FullName))
                            strSqlStatement = strSqlStatement & ",FromInvSiteRef_FullName=:FromInvSiteRef_FullName"
                        End If

                        If Not Item.ToInvSiteRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteRef_ListID", Item.ToInvSiteRef_ListID))
                            strSqlStatement = strSqlStatement & ",ToInvSiteRef_ListID=:ToInvSiteRef_ListID"
                        End If

                        If Not Item.ToInvSiteRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteRef_FullName", Item.ToInvSiteRef_FullName))
                            strSqlStatement = strSqlStatement & ",ToInvSiteRef_FullName=:ToInvSiteRef_FullName"
                        End If

                        If Not Item.FromInvSiteLocRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteLocRef_ListID", Item.FromInvSiteLocRef_ListID))
                            strSqlStatement = strSqlStatement & ",FromInvSiteLocRef_ListID=:FromInvSiteLocRef_ListID"
                        End If

                        If Not Item.FromInvSiteLocRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteLocRef_FullName", Item.FromInvSiteLocRef_FullName))
                            strSqlStatement = strSqlStatement & ",FromInvSiteLocRef_FullName=:FromInvSiteLocRef_FullName"
                        End If

                        If Not Item.ToInvSiteLocRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteLocRef_ListID", Item.ToInvSiteLocRef_ListID))
                            strSqlStatement = strSqlStatement & ",ToInvSiteLocRef_ListID=:ToInvSiteLocRef_ListID"
                        End If

                        If Not Item.ToInvSiteLocRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteLocRef_FullName", Item.ToInvSiteLocRef_FullName))
                            strSqlStatement = strSqlStatement & ",ToInvSiteLocRef_FullName=:ToInvSiteLocRef_FullName"
                        End If

                        If Not Item.Memo = "" Then
                            ' Memo is unquoted here; the parameter named Memo sits at the position
                            ' of the :Memo placeholder.
                            .Parameters.Add(New OracleParameter("Memo", Item.Memo))
                            strSqlStatement = strSqlStatement & ",Memo=:Memo"
                        End If

                        If Not Item.ExternalGUID = "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", Item.ExternalGUID))
                            strSqlStatement = strSqlStatement & ",ExternalGUID=:ExternalGUID"
                        End If

                        .Parameters.Add(New OracleParameter("LSData", ""))
                        strSqlStatement = strSqlStatement & ",LSData=:LSData"

                        If Not Item.UserData = "" Then
                            .Parameters.Add(New OracleParameter("UserData", Item.UserData))
                            strSqlStatement = strSqlStatement & ",UserData=:UserData"
                        End If

                        'WHERE CLAUSE-------------------------------
                        .Parameters.Add(New OracleParameter("TxnID", If(Item.TxnID, "")))
                        ' With positional binding, the TxnID parameter for the WHERE clause was
                        ' added last to match its place at the end of the text.
                        strSqlStatement = strSqlStatement & " WHERE TxnID=:TxnID"
                        strSqlStatement = strSqlStatement.Replace("UPDATE transferinventory Set ,", "UPDATE transferinventory Set ")
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSqlStatement
                    End With
                    'Run a SQL statement
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strColumns = ""
                    strValues = ""
                    strSqlStatement = "INSERT INTO transferinventory ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        'The primary key in the table to test and see if it exists or not-----------------
                        If Not Item.TxnID = "" Then
                            .Parameters.Add(New OracleParameter("TxnID", Item.TxnID))
                            strColumns = strColumns & "TxnID"
                            strValues = strValues & ":TxnID"
                        End If

                        If Not Item.TimeCreated = "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(Item.TimeCreated)))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",:TimeCreated"
                        End If

                        If Not Item.TimeModified = "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(Item.TimeModified)))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",:TimeModified"
                        End If

                        If Not Item.EditSequence = "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", Item.EditSequence))
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",:EditSequence"
                        End If

                        If Not Item.TxnNumber = "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", Item.TxnNumber))
                            strColumns = strColumns & ",TxnNumber"
                            strValues = strValues & ",:TxnNumber"
                        End If

                        If Not Item.TxnDate = "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(Item.TxnDate)))
                            strColumns = strColumns & ",TxnDate"
                            strValues = strValues & ",:TxnDate"
                        End If

                        If Not Item.RefNumber = "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", Item.RefNumber))
                            strColumns = strColumns & ",RefNumber"
                            strValues = strValues & ",:RefNumber"
                        End If

                        If Not Item.FromInvSiteRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteRef_ListID", Item.FromInvSiteRef_ListID))
                            strColumns = strColumns & ",FromInvSiteRef_ListID"
                            strValues = strValues & ",:FromInvSiteRef_ListID"
                        End If

                        If Not Item.FromInvSiteRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteRef_FullName", Item.FromInvSiteRef_FullName))
                            strColumns = strColumns & ",FromInvSiteRef_FullName"
                            strValues = strValues & ",:FromInvSiteRef_FullName"
                        End If

                        If Not Item.ToInvSiteRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteRef_ListID", Item.ToInvSiteRef_ListID))
                            strColumns = strColumns & ",ToInvSiteRef_ListID"
                            strValues = strValues & ",:ToInvSiteRef_ListID"
                        End If

                        If Not Item.ToInvSiteRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteRef_FullName", Item.ToInvSiteRef_FullName))
                            strColumns = strColumns & ",ToInvSiteRef_FullName"
                            strValues = strValues & ",:ToInvSiteRef_FullName"
                        End If

                        If Not Item.FromInvSiteLocRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteLocRef_ListID", Item.FromInvSiteLocRef_ListID))
                            strColumns = strColumns & ",FromInvSiteLocRef_ListID"
                            strValues = strValues & ",:FromInvSiteLocRef_ListID"
                        End If

                        If Not Item.FromInvSiteLocRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteLocRef_FullName", Item.FromInvSiteLocRef_FullName))
                            strColumns = strColumns & ",FromInvSiteLocRef_FullName"
                            strValues = strValues & ",:FromInvSiteLocRef_FullName"
                        End If

                        If Not Item.ToInvSiteLocRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteLocRef_ListID", Item.ToInvSiteLocRef_ListID))
                            strColumns = strColumns & ",ToInvSiteLocRef_ListID"
                            strValues = strValues & ",:ToInvSiteLocRef_ListID"
                        End If

                        If Not Item.ToInvSiteLocRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteLocRef_FullName", Item.ToInvSiteLocRef_FullName))
                            strColumns = strColumns & ",ToInvSiteLocRef_FullName"
                            strValues = strValues & ",:ToInvSiteLocRef_FullName"
                        End If

                        If Not Item.Memo = "" Then
                            .Parameters.Add(New OracleParameter("Memo", Item.Memo))
                            strColumns = strColumns & ",Memo"
                            strValues = strValues & ",:Memo"
                        End If

                        If Not Item.ExternalGUID = "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", Item.ExternalGUID))
                            strColumns = strColumns & ",ExternalGUID"
                            strValues = strValues & ",:ExternalGUID"
                        End If

                        If Not Item.UserData = "" Then
                            .Parameters.Add(New OracleParameter("UserData", Item.UserData))
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",:UserData"
                        End If

                        ' Same column and placeholder order rule as the other INSERTs; with
                        ' positional binding, the order of the Add calls above must match it too.
                        strSqlStatement = strSqlStatement & strColumns & " ) VALUES ( " & strValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSqlStatement
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception

                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & Item.TxnID & ". " & strSqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, Item.TxnID, Nothing)
            End Try
        Next

        If gSupportSubTablesPopulate Then
            For Each Item In _transferInventoryList
                If Item.transferInventoryLineRetList.Count > 0 Then
                    Try
                        If gCancel = True Then 'This if statement is mandatory
                            RaiseEvent CancelEvent() 'This Event Raising is mandatory
                            Exit Sub 'This is mandatory
                        End If
                        ' No transaction surrounds this delete and the inserts after it: an
                        ' exception during the inserts leaves the delete and any lines already
                        ' inserted in place, and the loop moves on to the next transfer.
                        DeleteChildRecordFromDB("transferinventorylineret", Item.TxnID)
                        RaiseEvent StatusEvent("Sending to database: TransferInventoryLineRet")
                        Dim rowcount As Int64 = 0
                        Dim rowTotal As Int64 = Item.transferInventoryLineRetList.Count

                        For Each subItem In Item.transferInventoryLineRetList
                            rowcount = rowcount + 1
                            RaiseEvent RecordEvent(rowcount, rowTotal)
                            strColumns = ""
                            strValues = ""
                            strSqlStatement = "INSERT INTO transferinventorylineret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                If Not subItem.TxnLineID = "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", subItem.TxnLineID))
                                    strColumns = strColumns & "TxnLineID"
                                    strValues = strValues & ":TxnLineID"
                                End If

                                If Not subItem.ItemRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", subItem.ItemRef_ListID))
                                    strColumns = strColumns & ",ItemRef_ListID"
                                    strValues = strValues & ",:ItemRef_ListID"
                                End If

                                If Not subItem.ItemRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", subItem.ItemRef_FullName))
                                    strColumns = strColumns & ",ItemRef_FullName"
                                    strValues = strValues & ",:ItemRef_FullName"
                                End If

                                If Not subItem.QuantityTransferred = "" Then
                                    .Parameters.Add(New OracleParameter("QuantityTransferred", Convert.ToDecimal(subItem.QuantityTransferred, Globalization.CultureInfo.InvariantCulture)))
                                    strColumns = strColumns & ",QuantityTransferred"
                                    strValues = strValues & ",:QuantityTransferred"
                                End If

                                If Not subItem.SerialNumber = "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber", subItem.SerialNumber))
                                    strColumns = strColumns & ",SerialNumber"
                                    strValues = strValues & ",:SerialNumber"
                                End If

                                If Not subItem.LotNumber = "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", subItem.LotNumber))
                                    strColumns = strColumns & ",LotNumber"
                                    strValues = strValues & ",:LotNumber"
                                End If

                                If Not subItem.FromInvSiteLocRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("FromInvSiteLocRef_ListID", subItem.FromInvSiteLocRef_ListID))
                                    strColumns = strColumns & ",FromInvSiteLocRef_ListID"
                                    strValues = strValues & ",:FromInvSiteLocRef_ListID"
                                End If

                                If Not subItem.FromInvSiteLocRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("FromInvSiteLocRef_FullName", subItem.FromInvSiteLocRef_FullName))
                                    strColumns = strColumns & ",FromInvSiteLocRef_FullName"
                                    strValues = strValues & ",:FromInvSiteLocRef_FullName"
                                End If

                                If Not subItem.ToInvSiteLocRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("ToInvSiteLocRef_ListID", subItem.ToInvSiteLocRef_ListID))
                                    strColumns = strColumns & ",ToInvSiteLocRef_ListID"
                                    strValues = strValues & ",:ToInvSiteLocRef_ListID"
                                End If

                                If Not subItem.ToInvSiteLocRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("ToInvSiteLocRef_FullName", subItem.ToInvSiteLocRef_FullName))
                                    strColumns = strColumns & ",ToInvSiteLocRef_FullName"
                                    strValues = strValues & ",:ToInvSiteLocRef_FullName"
                                End If

                                If Not subItem.PARENT_IDKEY = "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", subItem.PARENT_IDKEY))
                                    strColumns = strColumns & ",PARENT_IDKEY"
                                    strValues = strValues & ",:PARENT_IDKEY"
                                End If

                                If Not subItem.SeqNum = -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", subItem.SeqNum.ToString))
                                    strColumns = strColumns & ",SeqNum"
                                    strValues = strValues & ",:SeqNum"
                                End If

                                strSqlStatement = strSqlStatement & strColumns & " ) VALUES ( " & strValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strSqlStatement
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next

                    Catch ex As Exception

                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & Item.TxnID & ". " & strSqlStatement & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, Item.TxnID, Nothing)
                    End Try
                Else
                    DeleteChildRecordFromDB("transferinventorylineret", Item.TxnID)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Parses a QuickBooks reply into TransferInventory items appended to the given list. The reply
    ''' is _Response when that is non-empty, otherwise gResponse; _AddRs and _ModRs choose which
    ''' response element must be present, with _AddRs winning if both are set. The list is appended
    ''' to, never cleared, so callers pass a fresh list. Errors, including malformed XML, are logged
    ''' and recorded, and items parsed before the error stay in the list.
    ''' </summary>
    Private Sub WalkTransferInventoryQueryRs(_transferInventoryList As List(Of TransferInventory), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            If gCancel = True Then 'This If Statement is mandatory
                Exit Sub 'This is mandatory
            End If 'This If Statement is mandatory
            'basic element that you need to fill

            Dim responseXmlDoc As New System.Xml.XmlDocument
            'for populate and refresh response
            If _Response <> "" Then
                ' The worker thread always passes the reply it dequeued, so its parse does not
                ' read gResponse.
                responseXmlDoc.LoadXml(_Response)
            Else
                responseXmlDoc.LoadXml(gResponse)
            End If

            Dim responseNodeList As System.Xml.XmlNodeList

            ' With both flags False the QueryRs element is expected, as on the populate, refresh
            ' and worker paths.
            If _AddRs Then
                responseNodeList = responseXmlDoc.GetElementsByTagName("TransferInventoryAddRs")
            Else
                If _ModRs Then
                    responseNodeList = responseXmlDoc.GetElementsByTagName("TransferInventoryModRs")
                Else
                    'Notice that the last part of the nodelist is the type of response that you are getting from QuickBooks
                    responseNodeList = responseXmlDoc.GetElementsByTagName("TransferInventoryQueryRs")
                End If
            End If

            'if any response
            If responseNodeList.Count > 0 Then
                ' Only the first matching response element is kept in gResponseNode; if none is
                ' found the method adds nothing and logs nothing.
                gResponseNode = responseNodeList.Item(0)
                'response within the Grand father node
                'if the QuickBooks response is less than zero you have a error of any type. Check the Status Message
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' A status below zero skips parsing, and a non-numeric gStatusCode makes
                    ' Convert.ToInt32 throw into the Catch. The XPath starts with //, which
                    ' searches from the document root, so every TransferInventoryRet anywhere in
                    ' the reply is taken, not only those under gResponseNode.
                    Dim TransferInventoryRetNodeList As System.Xml.XmlNodeList = gResponseNode.SelectNodes("//TransferInventoryRet")
                    Dim x As Integer
                    ' Cancel is checked before each record, so a cancelled parse leaves the
                    ' records already added in the list.
                    For x = 0 To TransferInventoryRetNodeList.Count - 1
                        If gCancel = True Then 'This If Statement is mandatory
                            Exit Sub 'This is mandatory
                        End If
                        Dim TransferInventoryRet As System.Xml.XmlNode = TransferInventoryRetNodeList.Item(x)
                        WalkTransferInventoryRet(TransferInventoryRet, _transferInventoryList)
                    Next x

                End If

            End If

        Catch ex As Exception
            ' handle exception
            glog.LogEntry(gError, "Error Parsing TransferInventory Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkTransferInventoryQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Maps one TransferInventoryRet node to a TransferInventory with its lines and appends it to
    ''' the list. Each field is copied only when its element is present, so absent elements leave
    ''' the values a new TransferInventory starts with. The item is added only after every field and
    ''' line has been read; an exception on the way is logged, that record is dropped, and the
    ''' caller goes on to the next.
    ''' </summary>
    Private Sub WalkTransferInventoryRet(ByVal TransferInventoryRet As System.Xml.XmlNode, _transferInventoryList As List(Of TransferInventory))

        Try
            If gCancel = True Then 'This If Statement is mandatory
                Exit Sub 'This is mandatory
            End If 'This If Statement is mandatory
            ' A Nothing node returns without adding anything.
            If TransferInventoryRet Is Nothing Then Return

            Dim tempTransferInventory As New TransferInventory

            With tempTransferInventory
                ' TxnID is read first because the line loop below copies it into each line's
                ' PARENT_IDKEY.
                If TransferInventoryRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = TransferInventoryRet.SelectSingleNode("./TxnID").InnerText
                If TransferInventoryRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = TransferInventoryRet.SelectSingleNode("./TimeCreated").InnerText
                If TransferInventoryRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = TransferInventoryRet.SelectSingleNode("./TimeModified").InnerText
                If TransferInventoryRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = TransferInventoryRet.SelectSingleNode("./EditSequence").InnerText
                If TransferInventoryRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = TransferInventoryRet.SelectSingleNode("./TxnNumber").InnerText
                If TransferInventoryRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = TransferInventoryRet.SelectSingleNode("./TxnDate").InnerText
                If TransferInventoryRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = TransferInventoryRet.SelectSingleNode("./RefNumber").InnerText

                ' Reference elements are flattened into paired fields, ListID and FullName; a
                ' reference element with neither child sets nothing.
                If TransferInventoryRet.SelectSingleNode("./FromInventorySiteRef") IsNot Nothing Then
                    If TransferInventoryRet.SelectSingleNode("./FromInventorySiteRef/ListID") IsNot Nothing Then .FromInvSiteRef_ListID = TransferInventoryRet.SelectSingleNode("./FromInventorySiteRef/ListID").InnerText
                    If TransferInventoryRet.SelectSingleNode("./FromInventorySiteRef/FullName") IsNot Nothing Then .FromInvSiteRef_FullName = TransferInventoryRet.SelectSingleNode("./FromInventorySiteRef/FullName").InnerText

                End If

                If TransferInventoryRet.SelectSingleNode("./ToInventorySiteRef") IsNot Nothing Then
                    If TransferInventoryRet.SelectSingleNode("./ToInventorySiteRef/ListID") IsNot Nothing Then .ToInvSiteRef_ListID = TransferInventoryRet.SelectSingleNode("./ToInventorySiteRef/ListID").InnerText
                    If TransferInventoryRet.SelectSingleNode("./ToInventorySiteRef/FullName") IsNot Nothing Then .ToInvSiteRef_FullName = TransferInventoryRet.SelectSingleNode("./ToInventorySiteRef/FullName").InnerText

                End If

                If TransferInventoryRet.SelectSingleNode("./FromInventorySiteLocationRef") IsNot Nothing Then
                    If TransferInventoryRet.SelectSingleNode("./FromInventorySiteLocationRef/ListID") IsNot Nothing Then .FromInvSiteLocRef_ListID = TransferInventoryRet.SelectSingleNode("./FromInventorySiteLocationRef/ListID").InnerText
                    If TransferInventoryRet.SelectSingleNode("./FromInventorySiteLocationRef/FullName") IsNot Nothing Then .FromInvSiteLocRef_FullName = TransferInventoryRet.SelectSingleNode("./FromInventorySiteLocationRef/FullName").InnerText

                End If

                If TransferInventoryRet.SelectSingleNode("./ToInventorySiteLocationRef") IsNot Nothing Then
                    If TransferInventoryRet.SelectSingleNode("./ToInventorySiteLocationRef/ListID") IsNot Nothing Then .ToInvSiteLocRef_ListID = TransferInventoryRet.SelectSingleNode("./ToInventorySiteLocationRef/ListID").InnerText
                    If TransferInventoryRet.SelectSingleNode("./ToInventorySiteLocationRef/FullName") IsNot Nothing Then .ToInvSiteLocRef_FullName = TransferInventoryRet.SelectSingleNode("./ToInventorySiteLocationRef/FullName").InnerText

                End If

                If TransferInventoryRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = TransferInventoryRet.SelectSingleNode("./Memo").InnerText
                If TransferInventoryRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = TransferInventoryRet.SelectSingleNode("./ExternalGUID").InnerText

                ' The ./ path selects only direct TransferInventoryLineRet children of this
                ' record, unlike the // search for records, so lines are never taken from another
                ' transfer in the same reply.
                Dim TransferInventoryLineRetList As System.Xml.XmlNodeList = TransferInventoryRet.SelectNodes("./TransferInventoryLineRet")

                If TransferInventoryLineRetList IsNot Nothing Then
                    Dim m As Integer = 0
                    Dim tempTransferInventoryLineRet As New TransferInventoryLineRet
                    For m = 0 To TransferInventoryLineRetList.Count - 1
                        ' A new line object per node, so each list entry is distinct; the one
                        ' created before the loop is replaced on the first pass.
                        tempTransferInventoryLineRet = New TransferInventoryLineRet()
                        Dim TransferInventoryLineRet As System.Xml.XmlNode = TransferInventoryLineRetList.Item(m)
                        With tempTransferInventoryLineRet
                            If TransferInventoryLineRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = TransferInventoryLineRet.SelectSingleNode("./TxnLineID").InnerText

                            If TransferInventoryLineRet.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If TransferInventoryLineRet.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = TransferInventoryLineRet.SelectSingleNode("./ItemRef/ListID").InnerText
                                If TransferInventoryLineRet.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = TransferInventoryLineRet.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If

                            If TransferInventoryLineRet.SelectSingleNode("./QuantityTransferred") IsNot Nothing Then .QuantityTransferred = TransferInventoryLineRet.SelectSingleNode("./QuantityTransferred").InnerText
                            If TransferInventoryLineRet.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = TransferInventoryLineRet.SelectSingleNode("./SerialNumber").InnerText
                            If TransferInventoryLineRet.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = TransferInventoryLineRet.SelectSingleNode("./LotNumber").InnerText

                            If TransferInventoryLineRet.SelectSingleNode("./FromInventorySiteLocationRef") IsNot Nothing Then
                                If TransferInventoryLineRet.SelectSingleNode("./FromInventorySiteLocationRef/ListID") IsNot Nothing Then .FromInvSiteLocRef_ListID = TransferInventoryLineRet.SelectSingleNode("./FromInventorySiteLocationRef/ListID").InnerText
                                If TransferInventoryLineRet.SelectSingleNode("./FromInventorySiteLocationRef/FullName") IsNot Nothing Then .FromInvSiteLocRef_FullName = TransferInventoryLineRet.SelectSingleNode("./FromInventorySiteLocationRef/FullName").InnerText
                            End If

                            If TransferInventoryLineRet.SelectSingleNode("./ToInventorySiteLocationRef") IsNot Nothing Then
                                If TransferInventoryLineRet.SelectSingleNode("./ToInventorySiteLocationRef/ListID") IsNot Nothing Then .ToInvSiteLocRef_ListID = TransferInventoryLineRet.SelectSingleNode("./ToInventorySiteLocationRef/ListID").InnerText
                                If TransferInventoryLineRet.SelectSingleNode("./ToInventorySiteLocationRef/FullName") IsNot Nothing Then .ToInvSiteLocRef_FullName = TransferInventoryLineRet.SelectSingleNode("./ToInventorySiteLocationRef/FullName").InnerText
                            End If

                            ' Example: for a transfer with TxnID T and three lines, the lines get
                            ' PARENT_IDKEY T and SeqNum 1, 2 and 3 in document order; SeqNum -1 is
                            ' never produced here.
                            .PARENT_IDKEY = tempTransferInventory.TxnID
                            .SeqNum = m + 1
                        End With
                        tempTransferInventory.transferInventoryLineRetList.Add(tempTransferInventoryLineRet)
                    Next
                End If
            End With
            _transferInventoryList.Add(tempTransferInventory)

        Catch ex As Exception
            ' The log entry carries only the exception message; NewError adds the table and this
            ' method's name.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkTransferInventoryRet", ex.Message, "", Nothing)
        End Try

    End Sub

End Class
