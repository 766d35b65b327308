' Loads QuickBooks ItemSites records into the itemsites table and a matching row per record in an
' items table, or returns them as a list without touching the database. Populate makes one request
' when the record count fits in one query. Otherwise it hands off either to PopulateBlock, which
' fetches, parses and writes each block in turn, or to PopulateBlockMultiThreat, where
' GetRecordsFromQb fetches and parses blocks on a background thread and the calling thread writes
' them from a shared queue. RefreshFromQB writes one refresh reply into the existing table. Every
' path parses through WalkItemSitesQueryRs and WalkItemSitesRet, then passes the lists to
' SendResponseToDatabase, which picks the writer for the configured database type. Much state
' lives in globals such as gResponse, gStatusCode, gRetCount, gtotalRecord, gRecordSent and
' gCancel, so each request must come before the parse that reads its reply, and gCancel is checked
' between steps and for each record.
Imports System.Xml
Imports System.Threading
Imports System.Data.SqlClient
Imports MySql.Data
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' Each public operation replaces itemSitesList when it starts. A second operation started on the
''' same instance would therefore swap out the list the first one is filling, and
''' PopulateBlockMultiThreat would also replace both queues. Run one operation at a time per
''' instance.
''' </summary>
Public Class ItemSitess

    ' ReSharper disable InconsistentNaming
    Public itemSitesList As New List(Of ItemSites)

    'Database and QuickBooks name
    Public Const TableNameQB As String = "ItemSites"
    ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False

    ''' <summary>
    ''' The writers' SQL text has the name itemsites written out rather than built from this
    ''' constant. This constant goes to CreateTable, DeleteRecordFromDB and the Append queries, and
    ''' it is stored as TableName in each items row. If the table name changes, both places have to
    ''' change together.
    ''' </summary>
    Public Const TableNameDB As String = "itemsites"
    ' ReSharper disable once InconsistentNaming
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.ItemSites

    ''' <summary>
    ''' These three fields are copied from the globals only when GetAllItemSites gets status "0".
    ''' The populate and refresh paths never set them, so they describe the last successful
    ''' GetAllItemSites call.
    ''' </summary>
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""

    Public Const InsertAllows As Boolean = False
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True
    ' ReSharper enable InconsistentNaming

    'Record count
    Private mRecordCount As Integer = 0

    'Event handlers used by the class 
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Raised once per record during each writer's first pass, with gRecordSent already incremented
    ''' and gtotalRecord as the total. For example, the third of 40 records raises (3, 40). The
    ''' items pass raises no progress.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised when a checkpoint finds gCancel set. The cancel checks inside PopulateBlock's block
    ''' loop report "Ready" through StatusEvent instead, and the fetch thread never raises it.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' Raised only by GetAllItemSites. The populate and refresh paths report failures through glog
    ''' and NewError instead of this event.
    ''' </summary>
    Public Event ErrorEvent(_Message As String)

    'Class level error list
    Private errorList As New List(Of ErrorClass)

    ''' <summary>
    ''' Only the fetch thread uses this queue. It enqueues a reply and then peeks and dequeues it at
    ''' once, so the queue holds at most one reply, and only between those two steps.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Carries parsed blocks from GetRecordsFromQb to the writer loop in PopulateBlockMultiThreat
    ''' in arrival order. Both sides lock the queue object itself around Enqueue and Dequeue. Once a
    ''' list has been enqueued, the fetch thread starts a new list and does not touch that one
    ''' again.
    ''' </summary>
    Private mItemSitesParsedQueue As New Queue(Of List(Of ItemSites))


    '*****************************************************************************************************
    ' Clear error list at start of operation so it doesn't repeat errors.
    '*****************************************************************************************************
    Public Sub ClearErrorList()
        ' Assigns a new list instead of clearing the old one. A list a caller got earlier through
        ' GetErrorList therefore keeps its old entries and stops receiving new ones.
        errorList = New List(Of ErrorClass)
    End Sub

    '*****************************************************************************************************
    ' Get error list after a completed operation.
    '*****************************************************************************************************
    Public ReadOnly Property GetErrorList As List(Of ErrorClass)
        Get
            ' Returns the live list rather than a copy. A caller holding it sees whatever is added
            ' later, until ClearErrorList swaps in a new list.
            Return errorList
        End Get
    End Property

    '*****************************************************************************************************
    ' Return Items from list without a database connection or create or update table.
    '*****************************************************************************************************
    Public Function GetAllItemSites(Optional ByRef errorMsg As String = "") As List(Of ItemSites)
        ' Every failure path returns a new empty list. Errors also raise ErrorEvent and fill
        ' errorMsg, but the two cancel exits leave errorMsg as the caller passed it. An empty
        ' result alone therefore can't tell a cancel, an error and an empty QuickBooks table
        ' apart.
        Try

            'No quickbooks connection    
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSites table: " & "Error: No QuickBooks connection was found")
                Return New List(Of ItemSites)
            End If
            ' Each call starts a fresh list, so a list returned by an earlier call is neither
            ' cleared nor appended to by this one.
            itemSitesList = New List(Of ItemSites)
            Dim XMLerrorList As New List(Of String)

            'Send status back to calling project
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Set qbXML query request
            If gCancel Then
                ' A cancel seen before the request is built returns an empty list. No ErrorEvent
                ' is raised, and nothing is sent to QuickBooks.
                RaiseEvent CancelEvent()
                Return New List(Of ItemSites)
            End If

            'Query Quickbooks
            gXmlBuilder = New XMLBLDR
            ' The ItemSitesQueryRq aggregate is opened and closed with no child elements, so the
            ' request carries no filters and no iterator attributes. Unlike the populate paths,
            ' the whole reply is handled as one response.
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemSitesQueryRq", "", "", "")
                .EndAggregate("ItemSitesQueryRq")
                ' NewSendRequest's return value is stored straight into gResponse. The empty
                ' check, GetAttributes and WalkItemSitesQueryRs below all read that global rather
                ' than a local copy.
                gResponse = .NewSendRequest
            End With
            ' The used builder is swapped for a fresh instance, so the next code that uses
            ' gXmlBuilder does not start with this query's aggregates still in it.
            gXmlBuilder = New XMLBLDR 'Reset

            RaiseEvent StatusEvent("QuickBooks Queried")
            'Handle cancel
            If gCancel Then
                ' The second cancel check discards a reply that arrived after the user cancelled.
                ' The reply is not parsed and the caller gets an empty list.
                RaiseEvent CancelEvent()
                Return New List(Of ItemSites)
            End If

            ' Check if XMLResponse string is empty
            If gResponse = "" Then
                ' An empty reply ends the call before GetAttributes runs. The same global status
                ' text goes both into errorMsg and into the ErrorEvent message, prefixed with the
                ' table name.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSites table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSites)
            End If

            'First check the validity of the file and filter out non-support QuickBooks version
            'For example QuickBooks POS 2009 only maximum version 3 but not version 5 and above.
            'Pls note Quickbooks response of "1" is not an error in this module 
            Call GetAttributes(TableNameQB)
            ' Only status "0" leads to parsing. Any other code takes the error branch below and
            ' returns an empty list, even if the reply holds records.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                'Parse file into List
                Call WalkItemSitesQueryRs(itemSitesList)
                ' Returns the field itself, so the caller and this instance share one list object
                ' until the next operation replaces itemSitesList.
                Return itemSitesList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSites table: " & "Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSites)
            End If

        Catch ex As Exception
            ' Catches failures from the builder, the send and GetAttributes. Parse failures never
            ' arrive here because WalkItemSitesQueryRs and WalkItemSitesRet catch their own
            ' exceptions and return with whatever they had added.
            errorMsg = "ItemSites table. " & "ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSites table. " & "ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSites)
        End Try
    End Function

    '*****************************************************************************************************
    ' Get all records from QuickBooks. Create and Update database TableNameDB
    '*****************************************************************************************************
    Public Function Populate() As Boolean

        ' Returns True only after the whole list has been handed to the writer and AppendEndQuery
        ' has run. A cancel, an empty reply, a non-zero status, a missing database connection or
        ' an exception returns False. When the count is above the per-query limit, the result of
        ' the chosen block method is returned instead.
        Try

            'Log start of operation
            glog.LogEntry(gInfo, "Populating ItemSites Table.", gMyName, False)
            'Send status back to calling project
            RaiseEvent StatusEvent("Populating ItemSites Table.")
            'Clear sent record count
            gRecordSent = 0
            itemSitesList = New List(Of ItemSites)

            'Send status back to calling project
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Set qbXML query request
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Get record count from QB
            Call GetRecordCount(TableNameQB, EnumTableName)

            ' TryParse writes 0 to gtotalRecord when gRetCount is not a number, so the
            ' single-request path below runs. For example, with AmountRecordsPerQuery at 500, a
            ' count of 1200 goes to a block method and a count of 300 stays here.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                'This selection might be taken out for performance, reliability.
                'Too many records could be a problem for QuickBooks. User may get the memory error.
                'Decide whether to process multiple requests or through the window UI
                If gtotalRecord > gTask.AmountRecordsPerQuery Then
                    ' gPopulateMultiThreading picks the threaded method. Both block methods return
                    ' straight out of Populate, so the code below only runs for counts at or under
                    ' the limit, or for an unreadable count.
                    If gPopulateMultiThreading Then
                        'Loop through the windows UI. Number is set on the SyncWithQBUI
                        Return PopulateBlockMultiThreat()
                    Else
                        'Loop through the windows UI. Number is set on the SyncWithQBUI
                        Return PopulateBlock()
                    End If
                End If
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' After this call the method reads only gResponse, gStatusCode and gStatusMessage.
            ' Those globals are the only route by which SendRequestToQB's reply reaches the rest
            ' of Populate.
            Call SendRequestToQB(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' Check if XMLResponse string is empty
            If gCancel Then
                ' Cancel is tested before the empty-reply check. A cancelled request therefore
                ' returns False with CancelEvent even when no reply came back.
                RaiseEvent CancelEvent()
                Return False

            ElseIf gResponse = "" Then
                ' An empty reply is logged with gStatusMessage and returns False without raising
                ' any event, unlike the cancel branch just above it.
                glog.LogEntry(gError, "ItemSites: " & gStatusMessage, gMyName, False)
                Return False
            End If

            'First check the validity of the file and filter out non-support QuickBooks version
            'For example QuickBooks POS 2009 only maximum version 3 but not version 5 and above.
            'Pls note Quickbooks response of "1" is not an error in this module 
            Call GetAttributes(TableNameQB)
            ' Status "0" is the only code that leads to writing. The exact no-match text gets its
            ' own warning branch, and every other code is logged as an error. In all three cases
            ' the table is left untouched.
            If gStatusCode = "0" Then

                'Save reply from QuickBooks
                Call TracePopulateSave(TableNameQB, "")

                'Parse file into List
                Call WalkItemSitesQueryRs(itemSitesList)

                'Send response back to database
                RaiseEvent StatusEvent("Sending records to database")
                ' This is the last cancel check before the database is touched. From here on, a
                ' cancel is seen only per record inside the writer.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Open database connection (Create new connection instance)
                If Not OpenDatabaseConnection() Then
                    ' A missing connection is logged as an error but reported to the caller
                    ' through CancelEvent. No rows have been deleted yet, because the clearing
                    ' steps come after this check.
                    glog.LogEntry(gError, "Error Populating ItemSites Table. NO database connection.", gMyName, False)
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Delete existing data.
                Call AppendStartQuery(TableNameDB)

                'Create Table
                If gAppendData = "del" And gCreateTablesFromScratch Then
                    ' When gAppendData is "del", the table is rebuilt if gCreateTablesFromScratch
                    ' is set and its rows are deleted otherwise. Any other gAppendData value keeps
                    ' the existing rows, and the writer then inserts new rows or updates existing
                    ' ones.
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                    ' In this single-request path AppendStartQuery has already run before the
                    ' rebuild or delete. The two block methods call it after the clearing step.
                    Call DeleteRecordFromDB(TableNameDB, True)
                End If

                ' The total is reset to the parsed count, whatever GetRecordCount reported. With
                ' 250 parsed rows, RecordEvent runs from (1, 250) to (250, 250).
                gtotalRecord = itemSitesList.Count
                gRecordSent = 0
                Call SendResponseToDatabase(itemSitesList)
                ' A writer that sees gCancel exits its loop and returns normally. gCancel is
                ' therefore checked again here, and AppendEndQuery is skipped after a partial
                ' load.
                If gCancel Then
                    Return False
                End If
                ' Reached whenever the writer returns without a cancel. Per-record write errors
                ' are logged inside the writer and do not stop it, so a True result does not prove
                ' every row was stored.
                Call AppendEndQuery(TableNameDB)

                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

                ' This exact status text is logged as a warning rather than an error. The table is
                ' not cleared here, because clearing only happens on the status "0" branch.
                glog.LogEntry(gWarning, "ItemSites is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  ItemSites   Table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            ' Exceptions caught here come from the steps outside the parser and the writers, since
            ' those catch their own. The message is both logged and passed to NewError with the
            ' table name.
            glog.LogEntry(gError, "Error Populating ItemSites  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    '*****************************************************************************************************
    ' Get records from QuickBooks using the Multithread method.
    ' 1. Send request that only return a record count then 
    ' 2. loop through the count by subtracting the block size to create the request.
    '    Create the block request and fire the thread. Pick up any data handling left over when done.
    ' Send the data to a database, then delete all records in table.
    ' Insert the data. Populate = delete all records in the table and insert the QuickBooks data.
    '*****************************************************************************************************
    Private Function PopulateBlockMultiThreat
        ' If the database connection fails, the fetch thread started above is aborted.
        Dim qbXMLImport As String = ""
        ' intSendCount starts at the count from GetRecordCount and drops by a full
        ' AmountRecordsPerQuery for each block taken off the queue, whatever that block actually
        ' holds. With 1200 records and 500 per query it goes 1200, 700, 200, -300, so three blocks
        ' are written. The loop below ends when it reaches zero or below, when gCancel is set, or
        ' when the fetch thread has ended with nothing left to write. The fetch thread feeds the
        ' blocks while this thread prepares the table and writes them.
        Dim intSendCount As Integer = gtotalRecord
        ' Declared before the Try so the Catch can abort a thread that has already started. It
        ' stays Nothing if the failure happens before the thread is created.
        Dim t As Thread = Nothing

        Try

            'Send status back to calling project
            mResponseQueue = New Queue(Of String)
            ' Both queues and the counters are replaced before the thread starts. Blocks left over
            ' from an earlier threaded run on this instance therefore can't be written into this
            ' one.
            mItemSitesParsedQueue = New Queue(Of List(Of ItemSites))
            ' The fetch thread writes mRecordCount as replies arrive. The writer loop compares it
            ' with gtotalRecord to tell a finished fetch from one that stopped early.
            mRecordCount = 0
            itemSitesList = New List(Of ItemSites)

            RaiseEvent StatusEvent("Querying QuickBooks")
            'Handle cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Send a block multi-thread request
            t = New Thread(AddressOf GetRecordsFromQb)
            ' The fetch thread starts before the database connection opens, so QuickBooks work
            ' overlaps the database setup. Parsed blocks wait in mItemSitesParsedQueue until the
            ' loop below picks them up.
            t.Start()

            'Open database connection (Create new connection instance)
            If Not OpenDatabaseConnection() Then
                ' Abort raises a ThreadAbortException inside the fetch thread. Its Catch
                ' recognises the abort message and exits without logging an error or calling
                ' NewError.
                t.Abort()
                glog.LogEntry(gError, "Error Populating ItemSites Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is cleared only once the fetch thread has parsed its first block.
            If Not FirstBlockParsed(t, Function() mItemSitesParsedQueue.Count, TableNameQB) Then
                ' CancelEvent is raised here only when gCancel is set. Any other reason for a
                ' False result returns without an event, and no table has been rebuilt or cleared
                ' at this point.
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            'Create table
            If gAppendData = "del" And gCreateTablesFromScratch Then
                ' This runs on the writer thread while the fetch thread may already be parsing
                ' later blocks. Those blocks wait in the queue and are written only after this
                ' step, so the rebuild or delete can't remove them.
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                Call DeleteRecordFromDB(TableNameDB, True)
            End If

            'Delete existing data.
            Call AppendStartQuery(TableNameDB)

            ' Polls the parsed queue, waiting briefly while it is empty. Each pass that finds a
            ' block writes it on this thread while GetRecordsFromQb keeps fetching on the other.
            ' Once the fetch thread has ended with nothing left to write, the loop ends; a fetch
            ' that failed before reading every record ends the load without the end query.
            Do While True

                'Handle cancel
                If gCancel Then
                    ' Abort stops the fetch thread so it does not keep querying QuickBooks after a
                    ' cancel. Blocks still in the queue are left unwritten, and AppendEndQuery is
                    ' skipped.
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Wait for records needing to be sent to the database
                If mItemSitesParsedQueue.Count = 0 Then
                    ' The thread state is tested first and the queue count is read again after it.
                    ' A block queued just before the thread ended is therefore still written on a
                    ' later pass instead of being dropped.
                    If Not t.IsAlive AndAlso mItemSitesParsedQueue.Count = 0 Then
                        ' Success requires the fetch thread's running count to have reached
                        ' gtotalRecord. For example, 1200 fetched out of 1200 leaves the loop for
                        ' the end query, while 700 out of 1200 with the thread gone falls through
                        ' to the error below.
                        If mRecordCount >= gtotalRecord Then Exit Do
                        ' Returns False without CancelEvent or AppendEndQuery. Rows from blocks
                        ' already written stay in the table.
                        glog.LogEntry(gError, "Populate Block MultiThreat ItemSites  Table. Fetch stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    ' A 10 ms sleep keeps the poll from spinning while QuickBooks is still
                    ' answering the next block.
                    Thread.Sleep(10)
                    Continue Do
                End If
                If Not (mItemSitesParsedQueue.Count = 0) Then

                    'Send response back to database
                    RaiseEvent StatusEvent("Sending records to database")
                    ' Checked again just before a block is taken, so a cancel raised while the
                    ' loop was sleeping does not write one more block.
                    If gCancel Then
                        t.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    intSendCount -= gTask.AmountRecordsPerQuery
                    ' Dequeue holds the same lock the fetch thread holds for Enqueue, so the two
                    ' threads never change the queue at the same moment.
                    SyncLock mItemSitesParsedQueue
                        itemSitesList = mItemSitesParsedQueue.Dequeue()
                    End SyncLock

                    ' Each block goes through the same dispatcher as the single-request path. The
                    ' update-or-insert rule and the items pass therefore apply to every block in
                    ' the same way.
                    Call SendResponseToDatabase(itemSitesList)

                    ' The field is pointed at a new empty list so it no longer refers to the block
                    ' just written.
                    itemSitesList = New List(Of ItemSites)
                End If

                'Jump out of loop is all records have been sent to database.
                If intSendCount <= 0 Then Exit Do

            Loop

            ' Reached after intSendCount drops to zero or below, or after the fetch thread has
            ' read every record; every cancel path returns before it.
            If gCancel Then
                ' Catches a cancel that a writer saw during the last block, since the writer
                ' returns normally. AppendEndQuery is skipped in that case.
                Return False
            End If
            Call AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            ' t is Nothing if the exception came before the thread was created. Otherwise the
            ' fetch thread is aborted so it stops querying after this failure.
            If t IsNot Nothing Then
                t.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat ItemSites  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            ' This Catch is the only place in the class that calls TraceErrorSave, in addition to
            ' the log entry and NewError.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    '*****************************************************************************************************
    ' Get records from QuickBooks using the Multithread method.
    ' Sending Get command to QuickBooks. 
    ' Parsing out result specific to each table.
    ' Send parsed data to database handler.
    ' Throw data on queue.
    '*****************************************************************************************************
    Private Sub GetRecordsFromQb()

        ' Runs on the background thread started by PopulateBlockMultiThreat and shares gResponse,
        ' gRetCount, gIteratorRemainingCount, gIteratorID and gtotalRecord with the rest of the
        ' program. Each reply is parsed into a fresh list and enqueued. A new list is made before
        ' the next parse, so the writer never receives a list that is still being filled.
        Dim itemSitesList1 As New List(Of ItemSites)

        'Send request to QuickBooks
        Try

            'Get first sendrequest
            Call GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' An empty first reply ends the thread with only a log entry. The waiting side then
            ' finds the thread ended with nothing queued.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemSites  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            mResponseQueue.Enqueue(gResponse)
            ' The total becomes the first block's returned count plus the remaining count. For
            ' example, 500 returned with 700 remaining gives 1200. This replaces the value
            ' GetRecordCount had set.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Assigned rather than added to, because this is the first block of the run.
            mRecordCount = Integer.Parse(gRetCount)

            'Check for database handler queue 
            Call TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            ' The reply is traced through Peek before Dequeue removes it, so the trace and the
            ' parse see the same text.
            Call WalkItemSitesQueryRs(itemSitesList1, mResponseQueue.Dequeue)
            SyncLock mItemSitesParsedQueue
                mItemSitesParsedQueue.Enqueue(itemSitesList1)
            End SyncLock
            'Reset list
            itemSitesList1 = New List(Of ItemSites)

            RaiseEvent StatusEvent("QuickBooks Queried")
            'Cancel Request
            If gCancel Then Exit Sub

            ' Keeps fetching until the returned counts add up to the total. With 1200 records and
            ' 500 per block, the count goes 500, 1000, 1200, so two more requests follow the
            ' first.
            Do Until mRecordCount >= gtotalRecord
                'Handle cancel
                If gCancel Then Exit Sub

                'Wait for records needing to be sent to the database
                Do Until mItemSitesParsedQueue.Count <= 10
                    ' While more than 10 parsed blocks are waiting, the fetch pauses in 100 ms
                    ' steps. Up to 11 blocks can therefore be held at once: ten waiting plus the
                    ' one added right after the wait ends.
                    Thread.Sleep(100)
                Loop

                ' Each later call passes False and the current gIteratorID, where the opening call
                ' passed True and an empty ID.
                Call GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                itemSitesList1 = New List(Of ItemSites)

                'Parse the response from QuickBooks and enqueque the list
                Call TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                Call WalkItemSitesQueryRs(itemSitesList1, mResponseQueue.Dequeue)
                SyncLock mItemSitesParsedQueue
                    mItemSitesParsedQueue.Enqueue(itemSitesList1)
                End SyncLock

                ' The running count grows only after the block is queued. If gRetCount is not a
                ' number, Integer.Parse throws, the Catch logs it, and the thread ends with the
                ' count short of the total.
                mRecordCount += Integer.Parse(gRetCount)
            Loop

        Catch ex As Exception
            ' An abort from PopulateBlockMultiThreat, or any exception once gCancel is set, exits
            ' without logging. Only other failures reach glog and NewError.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemSites  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
        End Try
    End Sub

    '*****************************************************************************************************
    ' Get records from QuickBooks using the Multithread method in blocks.
    ' Loop through a data request in blocks.
    ' 1. Determine how many records could returned.
    ' 2. If too many then loop to retrieve all records in blocks limited by the AmountRecordsPerQuery.
    '*****************************************************************************************************
    Private Function PopulateBlock() As Boolean
        ' Runs every block on the calling thread: request, parse and write in turn, so only one
        ' block's list is held at a time. Returns True only after the last block and
        ' AppendEndQuery.
        Try

            'Clear sent record count
            gRecordSent = 0
            ' mRecordCount restarts at zero and counts rows QuickBooks returned, not rows written
            ' to the database.
            mRecordCount = 0

            'Send status back to calling project
            itemSitesList = New List(Of ItemSites)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The opening request passes True with no iterator ID. Its reply in gResponse is
            ' checked, parsed and written before any further request is made.
            Call GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' A False result ends the load before the database is opened, so an unusable first
            ' reply leaves the table as it was.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            'Parse the response from QuickBooks
            Call WalkItemSitesQueryRs(itemSitesList, gResponse)

            'Send response back to database
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Open database connection (Create new connection instance)
            If Not OpenDatabaseConnection() Then
                ' Logged as an error but signalled to the caller through CancelEvent. No rows have
                ' been deleted yet, because clearing follows this check.
                glog.LogEntry(gError, "Error Populating ItemSites Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            'Delete existing data.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                Call DeleteRecordFromDB(TableNameDB, True)
            End If

            ' Here AppendStartQuery comes after the clearing step. The first block is then written
            ' before the real total is read from the reply.
            Call AppendStartQuery(TableNameDB)
            Call SendResponseToDatabase(itemSitesList)
            ' The total is recomputed from the first reply only after that block is written.
            ' RecordEvent during the first block therefore still shows the count GetRecordCount
            ' gave. For example, 500 returned with 700 remaining gives 1200.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace receives the running count as text, for example "500" after the first
            ' block and "1000" after the second.
            Call TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' Each pass fetches, parses and writes one block. With 1200 total and 500 per block it
            ' runs twice, taking the count to 1000 and then 1200.
            Do Until mRecordCount >= gtotalRecord

                'Create new list
                itemSitesList = New List(Of ItemSites)

                'Send status back to calling project
                RaiseEvent StatusEvent("Querying QuickBooks")
                ' Cancels inside this loop report "Ready" through StatusEvent and return False
                ' without CancelEvent or AppendEndQuery. Rows from earlier blocks stay in the
                ' table.
                If gCancel Then
                    RaiseEvent StatusEvent("Ready")
                    Return False
                End If

                Call GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent StatusEvent("Ready")
                    Return False
                End If

                ' The count grows before the block is parsed and written. A block whose rows all
                ' fail to write still counts toward ending the loop.
                mRecordCount += Integer.Parse(gRetCount)

                'Parse the response from QuickBooks
                Call WalkItemSitesQueryRs(itemSitesList, gResponse)

                'Send response back to database
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent StatusEvent("Ready")
                    Return False
                End If

                Call SendResponseToDatabase(itemSitesList)

                Call TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            ' Catches a cancel that the writer saw during the final block, since the writer
            ' returns normally.
            If gCancel Then
                Return False
            End If
            Call AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            ' Rows already written stay in the table, and AppendEndQuery does not run after an
            ' exception.
            glog.LogEntry(gError, "Error Populating Block ItemSites  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    '*****************************************************************************************************
    ' Refresh data from QuickBooks. 
    '*****************************************************************************************************
    Public Function RefreshFromQB() As Boolean

        ' Writes one refresh reply into the existing table. Nothing is dropped or deleted,
        ' AppendStartQuery and AppendEndQuery are not called, and there is no block path, so the
        ' whole reply is one list. The method opens no database connection itself, so a connection
        ' for the configured type must already be open.
        Try
            'Logging
            glog.LogEntry(gInfo, "Refreshing ItemSites Table.", gMyName, False)

            'Set busy
            RaiseEvent StatusEvent("Refreshing ItemSites Table.")

            'Clear sent record count
            gRecordSent = 0

            'Dimension slist
            itemSitesList = New List(Of ItemSites)

            'Send status back to calling project
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            ' Set qbXML query request
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' SendRequestToQB_RefreshOperation takes the place of the populate request. Its reply
            ' is read back through gResponse and the status globals, as on the other paths.
            Call SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Check if XMLResponse string is empty
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemSites: " & gStatusMessage, gMyName, False)
                Return False
            End If

            'First check the validity of the file and filter out non-support QuickBooks version
            'For example QuickBooks POS 2009 only maximum version 3 but not version 5 and above.
            'Pls note Quickbooks response of "1" is not an error in this module 
            Call GetAttributes(TableNameQB)
            ' As on the other paths, only status "0" is written. Two forms of the no-match text
            ' are logged at info level, and everything else is logged as an error.
            If gStatusCode = "0" Then

                'Save reply from QuickBooks
                Call TraceRefreshSave(TableNameQB)

                'Parse file into List
                Call WalkItemSitesQueryRs(itemSitesList)

                'Send response back to database
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The total is the parsed count, so progress runs from 1 to n over the refreshed
                ' rows.
                gtotalRecord = itemSitesList.Count
                gRecordSent = 0
                ' Set only around this one call. SendResponseToDatabase catches its own
                ' exceptions, so control comes back here and the flag is cleared before any later
                ' populate writes.
                mRefreshing = True
                Call SendResponseToDatabase(itemSitesList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If

                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' No match is logged at info level but still returns False, so the Boolean alone
                ' can't separate nothing to refresh from a failure.
                glog.LogEntry(gInfo, "ItemSites table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = TableNameQB & " table. A query request did not find a matching object in QuickBooks" Then
                ' The same no-match case, with the message prefixed by the table name. It is
                ' logged exactly as received.
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing ItemSites table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemSites table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    '*****************************************************************************************************
    ' Main routine for sending each response to a database by database type.
    '*****************************************************************************************************
    Private Sub SendResponseToDatabase(_itemSitesList As List(Of ItemSites))
        ' Dispatches one list to the writer for the configured database type, with SqlServer and
        ' SqlServerNative sharing one writer. Any other DbType matches no Case, and nothing is
        ' written or logged. Exceptions are logged and recorded with NewError.
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_itemSitesList)
                Case Enumerations.DatabaseType.SqlServer
                    SQLServerPopulate(_itemSitesList)
                ' Azure goes through the SQL Server writer as well, so it uses oConnSQL and the
                ' @name parameter syntax.
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_itemSitesList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_itemSitesList)
                Case Enumerations.DatabaseType.Oracle
                    ' Oracle has its own writer because its SQL uses :name placeholders where the
                    ' other writers use @name.
                    OraclePopulate(_itemSitesList)
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ItemSites Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

    '*****************************************************************************************************
    ' Populate the Access database
    '*****************************************************************************************************
    Private Sub AccessPopulate(_itemSitesList As List(Of ItemSites))

        ' Writes each record to itemsites by update or insert, then makes a second pass that puts
        ' a row for each record into items. Each record has its own Try, so a failing record is
        ' logged and the loop moves on. A cancel in either pass leaves the rows written so far.
        Dim sql As String = ""
        Dim sqlUpdate As String = ""
        Dim sqlFields As String = ""
        Dim sqlvalue As String = ""

        'Insert record
        Dim CountRecords As Object = 0

        ' Open tables to be populated
        For Each itemSites As ItemSites In _itemSitesList
            Try

                'Main table ItemSites
                If gCancel Then
                    ' Exit Sub also skips the items pass below, so records already written to
                    ' itemsites in this call get no new items row.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Update screen, status and record count
                gRecordSent += 1
                ' sqlUpdate is cleared for each record, so a failure in the lookup logs an empty
                ' statement rather than the previous record's SQL.
                sqlUpdate = ""
                RaiseEvent StatusEvent("Sending to database: ItemSites")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Count record count. 
                '1. If true update records. 
                '2. If not then add records.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The lookup runs when user data is supported, when gAppendData is "", or
                    ' during a refresh. Otherwise CountRecords keeps its starting 0 for every
                    ' record in the call, and each record is inserted without a check.
                    sql = "SELECT COUNT(*) FROM itemsites WHERE ListID = @ListID"
                    ' OleDb binds parameters by position, not by name. The single @ListID value
                    ' fills the single placeholder here.
                    commandAccess = New OleDb.OleDbCommand(sql, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", If(itemSites.ListID, ""))
                    ' CountRecords is an Object, so the > 0 test below is a late-bound comparison
                    ' made at run time.
                    CountRecords = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If

                ' A count above one still takes this branch, and the UPDATE then changes every row
                ' with that ListID.
                If CountRecords > 0 Then
                    'Perform an update
                    sqlUpdate = "UPDATE itemsites Set "

                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()


                        ' Each non-empty field adds both a parameter and its SET entry, in the
                        ' same order. Empty fields are left out, so an update never overwrites a
                        ' stored value with an empty one.
                        If itemSites.TimeCreated <> "" Then
                            ' Dates go through Convert.ToDateTime, which uses the current culture.
                            ' The quantities below use the invariant culture instead.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSites.TimeCreated))
                            ' Only TimeCreated has no leading comma. When TimeCreated is empty,
                            ' the statement starts "Set ,", which the Replace below removes.
                            sqlUpdate &= "TimeCreated=@TimeCreated"
                        End If

                        If itemSites.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSites.TimeModified))
                            sqlUpdate &= ",TimeModified=@TimeModified"
                        End If

                        If itemSites.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemSites.EditSequence)
                            sqlUpdate &= ",EditSequence=@EditSequence"
                        End If

                        If itemSites.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", itemSites.ItemInvAssemblyRef_ListID)
                            sqlUpdate &= ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"
                        End If

                        If itemSites.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", itemSites.ItemInvAssemblyRef_FullName)
                            sqlUpdate &= ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"
                        End If

                        If itemSites.ItemInventoryRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", itemSites.ItemInventoryRef_ListID)
                            sqlUpdate &= ",ItemInventoryRef_ListID=@ItemInventoryRef_ListID"
                        End If

                        If itemSites.ItemInventoryRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", itemSites.ItemInventoryRef_FullName)
                            sqlUpdate &= ",ItemInventoryRef_FullName=@ItemInventoryRef_FullName"
                        End If

                        If itemSites.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", itemSites.InvSiteRef_ListID)
                            sqlUpdate &= ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If

                        If itemSites.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", itemSites.InvSiteRef_FullName)
                            sqlUpdate &= ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If

                        If itemSites.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemSites.InvSiteLocRef_ListID)
                            sqlUpdate &= ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If

                        If itemSites.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemSites.InvSiteLocRef_FullName)
                            sqlUpdate &= ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If

                        If itemSites.ReorderLevel <> "" Then
                            ' The invariant culture reads a dot as the decimal point on any
                            ' machine locale, so "12.50" becomes 12.50. Text that is not a number
                            ' throws, and the record is logged and skipped.
                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(itemSites.ReorderLevel, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",ReorderLevel=@ReorderLevel"
                        End If

                        If itemSites.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(itemSites.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnHand=@QuantityOnHand"
                        End If

                        If itemSites.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(itemSites.QuantityOnPurchaseOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnPurchaseOrders=@QuantityOnPurchaseOrders"
                        End If

                        If itemSites.QuantityOnSalesOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(itemSites.QuantityOnSalesOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnSalesOrders=@QuantityOnSalesOrders"
                        End If

                        If itemSites.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityToBeBuiltByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityToBeBuiltByPendingBuildTxns=@QuantityToBeBuiltByPendingBuildTxns"
                        End If

                        If itemSites.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityRequiredByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityRequiredByPendingBuildTxns=@QuantityRequiredByPendingBuildTxns"
                        End If

                        If itemSites.QuantityOnPendingTransfers <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(itemSites.QuantityOnPendingTransfers, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnPendingTransfers=@QuantityOnPendingTransfers"
                        End If

                        If itemSites.AssemblyBuildPoint <> "" Then
                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(itemSites.AssemblyBuildPoint, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",AssemblyBuildPoint=@AssemblyBuildPoint"
                        End If

                        ' LSData is added without a condition, so the SET list is never empty even
                        ' when every optional field is blank.
                        .Parameters.AddWithValue("@LSData", "")
                        sqlUpdate &= ",LSData=@LSData"

                        ' UserData is written only when set. WalkItemSitesRet never fills it, so
                        ' for parsed records this column keeps whatever it held.
                        If itemSites.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemSites.UserData)
                            sqlUpdate &= ",UserData=@UserData"
                        End If

                        ' The WHERE clause is always added, so an empty ListID matches no row.
                        .Parameters.AddWithValue("@ListID", If(itemSites.ListID, ""))
                        sqlUpdate &= " WHERE ListID=@ListID"
                        ' For example, with TimeCreated empty and TimeModified set, the text reads
                        ' "UPDATE itemsites Set ,TimeModified=..." and becomes "UPDATE itemsites
                        ' Set TimeModified=...".
                        sqlUpdate = sqlUpdate.Replace("UPDATE itemsites Set ,", "UPDATE itemsites Set ")

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandAccess.ExecuteNonQuery()

                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded count only statements that ran. A statement that
                    ' throws goes to the Catch before either counter is increased.
                    gRowsUpdated += 1

                Else
                    ' sqlFields and sqlvalue are rebuilt for each insert, so the column list and
                    ' the placeholder list stay paired.
                    sqlFields = ""
                    sqlvalue = ""

                    'Build SQL statement
                    sqlUpdate = "INSERT INTO itemsites ( "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        'Insert record
                        If itemSites.ListID <> "" Then

                            ' ListID is the first column and has no leading comma. Every later
                            ' column is appended with one, so the column and placeholder lists
                            ' line up.
                            .Parameters.AddWithValue("@ListID", itemSites.ListID)
                            sqlFields &= "ListID"
                            sqlvalue &= "@ListID"

                        End If

                        If itemSites.TimeCreated <> "" Then

                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSites.TimeCreated))
                            sqlFields &= ",TimeCreated"
                            sqlvalue &= ",@TimeCreated"

                        End If

                        If itemSites.TimeModified <> "" Then

                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSites.TimeModified))
                            sqlFields &= ",TimeModified"
                            sqlvalue &= ",@TimeModified"

                        End If

                        If itemSites.EditSequence <> "" Then

                            .Parameters.AddWithValue("@EditSequence", itemSites.EditSequence)
                            sqlFields &= ",EditSequence"
                            sqlvalue &= ",@EditSequence"

                        End If

                        If itemSites.ItemInvAssemblyRef_ListID <> "" Then

                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", itemSites.ItemInvAssemblyRef_ListID)
                            sqlFields &= ",ItemInvAssemblyRef_ListID"
                            sqlvalue &= ",@ItemInvAssemblyRef_ListID"

                        End If

                        If itemSites.ItemInvAssemblyRef_FullName <> "" Then

                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", itemSites.ItemInvAssemblyRef_FullName)
                            sqlFields &= ",ItemInvAssemblyRef_FullName"
                            sqlvalue &= ",@ItemInvAssemblyRef_FullName"

                        End If

                        If itemSites.ItemInventoryRef_ListID <> "" Then

                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", itemSites.ItemInventoryRef_ListID)
                            sqlFields &= ",ItemInventoryRef_ListID"
                            sqlvalue &= ",@ItemInventoryRef_ListID"

                        End If

                        If itemSites.ItemInventoryRef_FullName <> "" Then

                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", itemSites.ItemInventoryRef_FullName)
                            sqlFields &= ",ItemInventoryRef_FullName"
                            sqlvalue &= ",@ItemInventoryRef_FullName"

                        End If

                        If itemSites.InvSiteRef_ListID <> "" Then

                            .Parameters.AddWithValue("@InvSiteRef_ListID", itemSites.InvSiteRef_ListID)
                            sqlFields &= ",InvSiteRef_ListID"
                            sqlvalue &= ",@InvSiteRef_ListID"

                        End If

                        If itemSites.InvSiteRef_FullName <> "" Then

                            .Parameters.AddWithValue("@InvSiteRef_FullName", itemSites.InvSiteRef_FullName)
                            sqlFields &= ",InvSiteRef_FullName"
                            sqlvalue &= ",@InvSiteRef_FullName"

                        End If

                        If itemSites.InvSiteLocRef_ListID <> "" Then

                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemSites.InvSiteLocRef_ListID)
                            sqlFields &= ",InvSiteLocRef_ListID"
                            sqlvalue &= ",@InvSiteLocRef_ListID"

                        End If

                        If itemSites.InvSiteLocRef_FullName <> "" Then

                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemSites.InvSiteLocRef_FullName)
                            sqlFields &= ",InvSiteLocRef_FullName"
                            sqlvalue &= ",@InvSiteLocRef_FullName"

                        End If

                        If itemSites.ReorderLevel <> "" Then

                            ' A blank ReorderLevel is left out of the column list, so the insert
                            ' stores the column's default rather than 0.
                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(itemSites.ReorderLevel, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",ReorderLevel"
                            sqlvalue &= ",@ReorderLevel"

                        End If

                        If itemSites.QuantityOnHand <> "" Then

                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(itemSites.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnHand"
                            sqlvalue &= ",@QuantityOnHand"

                        End If

                        If itemSites.QuantityOnPurchaseOrders <> "" Then

                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(itemSites.QuantityOnPurchaseOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnPurchaseOrders"
                            sqlvalue &= ",@QuantityOnPurchaseOrders"

                        End If

                        If itemSites.QuantityOnSalesOrders <> "" Then

                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(itemSites.QuantityOnSalesOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnSalesOrders"
                            sqlvalue &= ",@QuantityOnSalesOrders"

                        End If

                        If itemSites.QuantityToBeBuiltByPendingBuildTxns <> "" Then

                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityToBeBuiltByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityToBeBuiltByPendingBuildTxns"
                            sqlvalue &= ",@QuantityToBeBuiltByPendingBuildTxns"

                        End If

                        If itemSites.QuantityRequiredByPendingBuildTxns <> "" Then

                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityRequiredByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityRequiredByPendingBuildTxns"
                            sqlvalue &= ",@QuantityRequiredByPendingBuildTxns"

                        End If

                        If itemSites.QuantityOnPendingTransfers <> "" Then

                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(itemSites.QuantityOnPendingTransfers, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnPendingTransfers"
                            sqlvalue &= ",@QuantityOnPendingTransfers"

                        End If

                        If itemSites.AssemblyBuildPoint <> "" Then

                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(itemSites.AssemblyBuildPoint, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",AssemblyBuildPoint"
                            sqlvalue &= ",@AssemblyBuildPoint"

                        End If

                        ' The insert has no LSData column, unlike the update, so a new row gets
                        ' the column's default.
                        If itemSites.UserData <> "" Then

                            .Parameters.AddWithValue("@UserData", itemSites.UserData)
                            sqlFields &= ",UserData"
                            sqlvalue &= ",@UserData"

                        End If
                        ' For example, a record with only ListID and QuantityOnHand gives "INSERT
                        ' INTO itemsites ( ListID,QuantityOnHand ) VALUES (
                        ' @ListID,@QuantityOnHand )".
                        sqlUpdate &= sqlFields & " ) VALUES ( " & sqlvalue & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandAccess.ExecuteNonQuery()

                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If


            Catch ex As Exception
                ' The command is disposed on failure too. The record's ListID and the statement
                ' text go into the log, so the failing row can be found.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & itemSites.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, itemSites.ListID, Nothing)
            End Try
        Next

        ' This pass runs for every record in the list, including any whose itemsites write failed
        ' in the first pass.
        For Each itemSites As ItemSites In _itemSitesList
            'Delete from database before the insert
            'Crude function of delete from database and the insert new records.
            Try

                'Update screen, status and record count
                RaiseEvent StatusEvent("Sending to database: Item")

                'Handle cancel
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                Call DeleteListRecordFromDB("items", itemSites.ListID, False)

                'Insert Items operation that is derived from the main table
                'Build SQL statement
                sqlFields = ""
                sqlvalue = ""
                sqlUpdate = "INSERT INTO items ( "
                commandAccess = New OleDb.OleDbCommand
                With commandAccess
                    .Parameters.Clear()

                    'Must have
                    If itemSites.ListID <> "" Then

                        .Parameters.AddWithValue("@ListID", itemSites.ListID)
                        sqlFields &= "ListID"
                        sqlvalue &= "@ListID"

                    End If
                    ' TableName is added without a condition and takes TableNameDB, so every items
                    ' row this pass writes carries "itemsites".
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sqlFields &= ",TableName"
                    sqlvalue &= ",@TableName"
                    'Complete the SQL statement.
                    sqlUpdate &= sqlFields & " ) VALUES ( " & sqlvalue & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = sqlUpdate
                End With

                commandAccess.ExecuteNonQuery()

                commandAccess.Dispose()

            Catch ex As Exception
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & itemSites.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, itemSites.ListID, Nothing)
            End Try
        Next
    End Sub

    '*****************************************************************************************************
    ' Populate the Sql server database
    '*****************************************************************************************************
    Private Sub SQLServerPopulate(_itemSitesList As List(Of ItemSites))

        ' Same two passes as the Access writer, over oConnSQL. SqlClient binds parameters by name,
        ' so every @name in the text needs a parameter of the same name, which is why each SET
        ' entry and its parameter are added together.
        Dim sql As String = ""
        Dim sqlUpdate As String = ""
        Dim sqlFields As String = ""
        Dim sqlvalue As String = ""
        Dim CountRecords As Object = 0

        ' Open tables to be populated
        For Each itemSites As ItemSites In _itemSitesList
            Try
                'Update screen, status and record count
                If gCancel Then
                    ' Exiting here also skips the items pass, so items rows are written only for
                    ' lists that got through the whole first pass.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Update screen, status and record count
                gRecordSent += 1
                sqlUpdate = ""
                RaiseEvent StatusEvent("Sending to database: ItemSites")
                ' Only the callers reset gRecordSent, so during a block load it keeps rising
                ' across blocks. For example, the first record of the third 500-row block is
                ' reported as 1001.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Count record count. 
                '1. If true update records. 
                '2. If not then add records.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    sql = "SELECT COUNT(*) FROM itemsites WHERE ListID = @ListID"
                    ' Each lookup builds and disposes its own command on oConnSQL, which must
                    ' already be open. The populate paths open it through OpenDatabaseConnection
                    ' before any write.
                    commandSQL = New SqlClient.SqlCommand(sql, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(itemSites.ListID, ""))
                    CountRecords = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                ' With gAppendData set to "del", user data unsupported and no refresh running, no
                ' lookup happens and this test sees the starting 0. A freshly cleared table
                ' therefore receives plain inserts.
                If CountRecords > 0 Then
                    'Perform an update
                    sqlUpdate = "UPDATE itemsites Set "

                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()


                        If itemSites.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on text it can't read as a date. The
                            ' record is then logged with the partly built statement and left
                            ' unwritten.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSites.TimeCreated))
                            sqlUpdate &= "TimeCreated=@TimeCreated"
                        End If

                        If itemSites.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSites.TimeModified))
                            sqlUpdate &= ",TimeModified=@TimeModified"
                        End If

                        If itemSites.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemSites.EditSequence)
                            sqlUpdate &= ",EditSequence=@EditSequence"
                        End If

                        If itemSites.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", itemSites.ItemInvAssemblyRef_ListID)
                            sqlUpdate &= ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"
                        End If

                        If itemSites.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", itemSites.ItemInvAssemblyRef_FullName)
                            sqlUpdate &= ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"
                        End If

                        If itemSites.ItemInventoryRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", itemSites.ItemInventoryRef_ListID)
                            sqlUpdate &= ",ItemInventoryRef_ListID=@ItemInventoryRef_ListID"
                        End If

                        If itemSites.ItemInventoryRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", itemSites.ItemInventoryRef_FullName)
                            sqlUpdate &= ",ItemInventoryRef_FullName=@ItemInventoryRef_FullName"
                        End If

                        If itemSites.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", itemSites.InvSiteRef_ListID)
                            sqlUpdate &= ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If

                        If itemSites.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", itemSites.InvSiteRef_FullName)
                            sqlUpdate &= ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If

                        If itemSites.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemSites.InvSiteLocRef_ListID)
                            sqlUpdate &= ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If

                        If itemSites.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemSites.InvSiteLocRef_FullName)
                            sqlUpdate &= ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If

                        If itemSites.ReorderLevel <> "" Then
                            ' Quantities are passed as Decimal values, so AddWithValue gives
                            ' SqlClient a decimal parameter type.
                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(itemSites.ReorderLevel, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",ReorderLevel=@ReorderLevel"
                        End If

                        If itemSites.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(itemSites.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnHand=@QuantityOnHand"
                        End If

                        If itemSites.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(itemSites.QuantityOnPurchaseOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnPurchaseOrders=@QuantityOnPurchaseOrders"
                        End If

                        If itemSites.QuantityOnSalesOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(itemSites.QuantityOnSalesOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnSalesOrders=@QuantityOnSalesOrders"
                        End If

                        If itemSites.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityToBeBuiltByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityToBeBuiltByPendingBuildTxns=@QuantityToBeBuiltByPendingBuildTxns"
                        End If

                        If itemSites.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityRequiredByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityRequiredByPendingBuildTxns=@QuantityRequiredByPendingBuildTxns"
                        End If

                        If itemSites.QuantityOnPendingTransfers <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(itemSites.QuantityOnPendingTransfers, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnPendingTransfers=@QuantityOnPendingTransfers"
                        End If

                        If itemSites.AssemblyBuildPoint <> "" Then
                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(itemSites.AssemblyBuildPoint, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",AssemblyBuildPoint=@AssemblyBuildPoint"
                        End If

                        ' Even an update that changes only quantities resets LSData, because this
                        ' entry is added without a condition.
                        .Parameters.AddWithValue("@LSData", "")
                        sqlUpdate &= ",LSData=@LSData"

                        If itemSites.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemSites.UserData)
                            sqlUpdate &= ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@ListID", If(itemSites.ListID, ""))
                        ' The WHERE clause always comes last, after all SET entries, whichever
                        ' fields were present.
                        sqlUpdate &= " WHERE ListID=@ListID"
                        ' For example, a record with only QuantityOnHand set ends as "UPDATE
                        ' itemsites Set QuantityOnHand=@QuantityOnHand,LSData=@LSData WHERE
                        ' ListID=@ListID".
                        sqlUpdate = sqlUpdate.Replace("UPDATE itemsites Set ,", "UPDATE itemsites Set ")

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandSQL.ExecuteNonQuery()

                    commandSQL.Dispose()
                    gRowsUpdated += 1

                Else
                    sqlFields = ""
                    sqlvalue = ""

                    'Build SQL statement
                    sqlUpdate = "INSERT INTO itemsites ( "
                    ' A new command object for each insert means no parameters carry over from the
                    ' lookup or from the previous record.
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        'Insert record
                        If itemSites.ListID <> "" Then

                            .Parameters.AddWithValue("@ListID", itemSites.ListID)
                            sqlFields &= "ListID"
                            sqlvalue &= "@ListID"

                        End If

                        If itemSites.TimeCreated <> "" Then

                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSites.TimeCreated))
                            sqlFields &= ",TimeCreated"
                            sqlvalue &= ",@TimeCreated"

                        End If

                        If itemSites.TimeModified <> "" Then

                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSites.TimeModified))
                            sqlFields &= ",TimeModified"
                            sqlvalue &= ",@TimeModified"

                        End If

                        If itemSites.EditSequence <> "" Then

                            .Parameters.AddWithValue("@EditSequence", itemSites.EditSequence)
                            sqlFields &= ",EditSequence"
                            sqlvalue &= ",@EditSequence"

                        End If

                        If itemSites.ItemInvAssemblyRef_ListID <> "" Then

                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", itemSites.ItemInvAssemblyRef_ListID)
                            sqlFields &= ",ItemInvAssemblyRef_ListID"
                            sqlvalue &= ",@ItemInvAssemblyRef_ListID"

                        End If

                        If itemSites.ItemInvAssemblyRef_FullName <> "" Then

                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", itemSites.ItemInvAssemblyRef_FullName)
                            sqlFields &= ",ItemInvAssemblyRef_FullName"
                            sqlvalue &= ",@ItemInvAssemblyRef_FullName"

                        End If

                        If itemSites.ItemInventoryRef_ListID <> "" Then

                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", itemSites.ItemInventoryRef_ListID)
                            sqlFields &= ",ItemInventoryRef_ListID"
                            sqlvalue &= ",@ItemInventoryRef_ListID"

                        End If

                        If itemSites.ItemInventoryRef_FullName <> "" Then

                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", itemSites.ItemInventoryRef_FullName)
                            sqlFields &= ",ItemInventoryRef_FullName"
                            sqlvalue &= ",@ItemInventoryRef_FullName"

                        End If

                        If itemSites.InvSiteRef_ListID <> "" Then

                            .Parameters.AddWithValue("@InvSiteRef_ListID", itemSites.InvSiteRef_ListID)
                            sqlFields &= ",InvSiteRef_ListID"
                            sqlvalue &= ",@InvSiteRef_ListID"

                        End If

                        If itemSites.InvSiteRef_FullName <> "" Then

                            .Parameters.AddWithValue("@InvSiteRef_FullName", itemSites.InvSiteRef_FullName)
                            sqlFields &= ",InvSiteRef_FullName"
                            sqlvalue &= ",@InvSiteRef_FullName"

                        End If

                        If itemSites.InvSiteLocRef_ListID <> "" Then

                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemSites.InvSiteLocRef_ListID)
                            sqlFields &= ",InvSiteLocRef_ListID"
                            sqlvalue &= ",@InvSiteLocRef_ListID"

                        End If

                        If itemSites.InvSiteLocRef_FullName <> "" Then

                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemSites.InvSiteLocRef_FullName)
                            sqlFields &= ",InvSiteLocRef_FullName"
                            sqlvalue &= ",@InvSiteLocRef_FullName"

                        End If

                        If itemSites.ReorderLevel <> "" Then

                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(itemSites.ReorderLevel, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",ReorderLevel"
                            sqlvalue &= ",@ReorderLevel"

                        End If

                        If itemSites.QuantityOnHand <> "" Then

                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(itemSites.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnHand"
                            sqlvalue &= ",@QuantityOnHand"

                        End If

                        If itemSites.QuantityOnPurchaseOrders <> "" Then

                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(itemSites.QuantityOnPurchaseOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnPurchaseOrders"
                            sqlvalue &= ",@QuantityOnPurchaseOrders"

                        End If

                        If itemSites.QuantityOnSalesOrders <> "" Then

                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(itemSites.QuantityOnSalesOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnSalesOrders"
                            sqlvalue &= ",@QuantityOnSalesOrders"

                        End If

                        If itemSites.QuantityToBeBuiltByPendingBuildTxns <> "" Then

                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityToBeBuiltByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityToBeBuiltByPendingBuildTxns"
                            sqlvalue &= ",@QuantityToBeBuiltByPendingBuildTxns"

                        End If

                        If itemSites.QuantityRequiredByPendingBuildTxns <> "" Then

                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityRequiredByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityRequiredByPendingBuildTxns"
                            sqlvalue &= ",@QuantityRequiredByPendingBuildTxns"

                        End If

                        If itemSites.QuantityOnPendingTransfers <> "" Then

                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(itemSites.QuantityOnPendingTransfers, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnPendingTransfers"
                            sqlvalue &= ",@QuantityOnPendingTransfers"

                        End If

                        If itemSites.AssemblyBuildPoint <> "" Then

                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(itemSites.AssemblyBuildPoint, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",AssemblyBuildPoint"
                            sqlvalue &= ",@AssemblyBuildPoint"

                        End If

                        If itemSites.UserData <> "" Then

                            .Parameters.AddWithValue("@UserData", itemSites.UserData)
                            sqlFields &= ",UserData"
                            sqlvalue &= ",@UserData"

                        End If

                        'Complete the SQL statement.
                        sqlUpdate &= sqlFields & " ) VALUES ( " & sqlvalue & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    ' An insert that breaks a table constraint throws here. It is caught for this
                    ' record alone, so the rest of the list is still written.
                    commandSQL.ExecuteNonQuery()

                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & itemSites.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, itemSites.ListID, Nothing)
            End Try
        Next

        ' Items pass for SQL Server. A cancel seen here leaves the items rows for the remaining
        ' records unwritten.
        For Each itemSites As ItemSites In _itemSitesList
            'Delete from database before the insert
            'Crude function of delete from database and the insert new records.
            Try

                'Update screen, status and record count
                RaiseEvent StatusEvent("Sending to database: Item")

                'Handle cancel
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                Call DeleteListRecordFromDB("items", itemSites.ListID, False)

                'Insert Items operation that is derived from the main table
                'Build SQL statement
                sqlFields = ""
                sqlvalue = ""
                sqlUpdate = "INSERT INTO items ( "
                commandSQL = New SqlClient.SqlCommand
                With commandSQL
                    .Parameters.Clear()

                    'Must have
                    If itemSites.ListID <> "" Then

                        .Parameters.AddWithValue("@ListID", itemSites.ListID)
                        sqlFields &= "ListID"
                        sqlvalue &= "@ListID"

                    End If
                    ' TableNameDB is passed as a parameter, like ListID, rather than written into
                    ' the statement text.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sqlFields &= ",TableName"
                    sqlvalue &= ",@TableName"
                    'Complete the SQL statement.
                    sqlUpdate &= sqlFields & " ) VALUES ( " & sqlvalue & " )"
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = sqlUpdate
                End With

                commandSQL.ExecuteNonQuery()

                commandSQL.Dispose()

            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & itemSites.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, itemSites.ListID, Nothing)
            End Try
        Next
    End Sub

    '*****************************************************************************************************
    ' Populate the MySQL server database
    '*****************************************************************************************************
    Private Sub MySQLServerPopulate(_itemSitesList As List(Of ItemSites))
        ' Same two passes over oConnMySQL. The MySQL connector accepts the @name form, so the
        ' statement text matches the SQL Server writer and only the command class differs.
        Dim sql As String = ""
        Dim sqlUpdate As String = ""
        Dim sqlFields As String = ""
        Dim sqlvalue As String = ""
        Dim CountRecords As Object = 0

        ' Open tables to be populated
        For Each itemSites As ItemSites In _itemSitesList
            Try
                'Update screen, status and record count
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Update screen, status and record count
                gRecordSent += 1
                sqlUpdate = ""
                RaiseEvent StatusEvent("Sending to database: ItemSites")
                ' Progress is raised before the write is attempted, so a record that then fails is
                ' still counted in gRecordSent.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Count record count. 
                '1. If true update records. 
                '2. If not then add records.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    sql = "SELECT COUNT(*) FROM itemsites WHERE ListID = @ListID"
                    commandMySQL = New MySqlClient.MySqlCommand(sql, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(itemSites.ListID, ""))
                    ' MySQL returns COUNT(*) as a 64-bit integer. The late-bound > 0 test below
                    ' compares it without a cast.
                    CountRecords = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If

                ' For example, during a refresh a ListID already stored gives a count of 1 and is
                ' updated, while a ListID new since the last populate gives 0 and is inserted.
                If CountRecords > 0 Then
                    'Perform an update
                    sqlUpdate = "UPDATE itemsites Set "

                    commandMySQL = New MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()


                        If itemSites.TimeCreated <> "" Then
                            ' The date reaches MySQL as a DateTime parameter, so no date format is
                            ' written into the SQL text.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSites.TimeCreated))
                            sqlUpdate &= "TimeCreated=@TimeCreated"
                        End If

                        If itemSites.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSites.TimeModified))
                            sqlUpdate &= ",TimeModified=@TimeModified"
                        End If

                        If itemSites.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemSites.EditSequence)
                            sqlUpdate &= ",EditSequence=@EditSequence"
                        End If

                        If itemSites.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", itemSites.ItemInvAssemblyRef_ListID)
                            sqlUpdate &= ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"
                        End If

                        If itemSites.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", itemSites.ItemInvAssemblyRef_FullName)
                            sqlUpdate &= ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"
                        End If

                        If itemSites.ItemInventoryRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", itemSites.ItemInventoryRef_ListID)
                            sqlUpdate &= ",ItemInventoryRef_ListID=@ItemInventoryRef_ListID"
                        End If

                        If itemSites.ItemInventoryRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", itemSites.ItemInventoryRef_FullName)
                            sqlUpdate &= ",ItemInventoryRef_FullName=@ItemInventoryRef_FullName"
                        End If

                        If itemSites.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", itemSites.InvSiteRef_ListID)
                            sqlUpdate &= ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If

                        If itemSites.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", itemSites.InvSiteRef_FullName)
                            sqlUpdate &= ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If

                        If itemSites.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemSites.InvSiteLocRef_ListID)
                            sqlUpdate &= ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If

                        If itemSites.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemSites.InvSiteLocRef_FullName)
                            sqlUpdate &= ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If

                        If itemSites.ReorderLevel <> "" Then
                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(itemSites.ReorderLevel, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",ReorderLevel=@ReorderLevel"
                        End If

                        If itemSites.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(itemSites.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnHand=@QuantityOnHand"
                        End If

                        If itemSites.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(itemSites.QuantityOnPurchaseOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnPurchaseOrders=@QuantityOnPurchaseOrders"
                        End If

                        If itemSites.QuantityOnSalesOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(itemSites.QuantityOnSalesOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnSalesOrders=@QuantityOnSalesOrders"
                        End If

                        If itemSites.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityToBeBuiltByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityToBeBuiltByPendingBuildTxns=@QuantityToBeBuiltByPendingBuildTxns"
                        End If

                        If itemSites.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityRequiredByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityRequiredByPendingBuildTxns=@QuantityRequiredByPendingBuildTxns"
                        End If

                        If itemSites.QuantityOnPendingTransfers <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(itemSites.QuantityOnPendingTransfers, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",QuantityOnPendingTransfers=@QuantityOnPendingTransfers"
                        End If

                        If itemSites.AssemblyBuildPoint <> "" Then
                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(itemSites.AssemblyBuildPoint, Globalization.CultureInfo.InvariantCulture))
                            sqlUpdate &= ",AssemblyBuildPoint=@AssemblyBuildPoint"
                        End If

                        .Parameters.AddWithValue("@LSData", "")
                        sqlUpdate &= ",LSData=@LSData"

                        If itemSites.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemSites.UserData)
                            sqlUpdate &= ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@ListID", If(itemSites.ListID, ""))
                        sqlUpdate &= " WHERE ListID=@ListID"
                        ' Without this Replace, a record with no TimeCreated would send "Set ," to
                        ' MySQL, which rejects it as a syntax error.
                        sqlUpdate = sqlUpdate.Replace("UPDATE itemsites Set ,", "UPDATE itemsites Set ")

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandMySQL.ExecuteNonQuery()

                    commandMySQL.Dispose()
                    gRowsUpdated += 1

                Else
                    sqlFields = ""
                    sqlvalue = ""

                    'Build SQL statement
                    sqlUpdate = "INSERT INTO itemsites ( "
                    commandMySQL = New MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        'Insert record
                        If itemSites.ListID <> "" Then

                            .Parameters.AddWithValue("@ListID", itemSites.ListID)
                            sqlFields &= "ListID"
                            sqlvalue &= "@ListID"

                        End If

                        If itemSites.TimeCreated <> "" Then

                            ' The insert converts each field the same way the update does, so a
                            ' value that fails conversion fails in both branches.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSites.TimeCreated))
                            sqlFields &= ",TimeCreated"
                            sqlvalue &= ",@TimeCreated"

                        End If

                        If itemSites.TimeModified <> "" Then

                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSites.TimeModified))
                            sqlFields &= ",TimeModified"
                            sqlvalue &= ",@TimeModified"

                        End If

                        If itemSites.EditSequence <> "" Then

                            .Parameters.AddWithValue("@EditSequence", itemSites.EditSequence)
                            sqlFields &= ",EditSequence"
                            sqlvalue &= ",@EditSequence"

                        End If

                        If itemSites.ItemInvAssemblyRef_ListID <> "" Then

                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", itemSites.ItemInvAssemblyRef_ListID)
                            sqlFields &= ",ItemInvAssemblyRef_ListID"
                            sqlvalue &= ",@ItemInvAssemblyRef_ListID"

                        End If

                        If itemSites.ItemInvAssemblyRef_FullName <> "" Then

                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", itemSites.ItemInvAssemblyRef_FullName)
                            sqlFields &= ",ItemInvAssemblyRef_FullName"
                            sqlvalue &= ",@ItemInvAssemblyRef_FullName"

                        End If

                        If itemSites.ItemInventoryRef_ListID <> "" Then

                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", itemSites.ItemInventoryRef_ListID)
                            sqlFields &= ",ItemInventoryRef_ListID"
                            sqlvalue &= ",@ItemInventoryRef_ListID"

                        End If

                        If itemSites.ItemInventoryRef_FullName <> "" Then

                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", itemSites.ItemInventoryRef_FullName)
                            sqlFields &= ",ItemInventoryRef_FullName"
                            sqlvalue &= ",@ItemInventoryRef_FullName"

                        End If

                        If itemSites.InvSiteRef_ListID <> "" Then

                            .Parameters.AddWithValue("@InvSiteRef_ListID", itemSites.InvSiteRef_ListID)
                            sqlFields &= ",InvSiteRef_ListID"
                            sqlvalue &= ",@InvSiteRef_ListID"

                        End If

                        If itemSites.InvSiteRef_FullName <> "" Then

                            .Parameters.AddWithValue("@InvSiteRef_FullName", itemSites.InvSiteRef_FullName)
                            sqlFields &= ",InvSiteRef_FullName"
                            sqlvalue &= ",@InvSiteRef_FullName"

                        End If

                        If itemSites.InvSiteLocRef_ListID <> "" Then

                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemSites.InvSiteLocRef_ListID)
                            sqlFields &= ",InvSiteLocRef_ListID"
                            sqlvalue &= ",@InvSiteLocRef_ListID"

                        End If

                        If itemSites.InvSiteLocRef_FullName <> "" Then

                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemSites.InvSiteLocRef_FullName)
                            sqlFields &= ",InvSiteLocRef_FullName"
                            sqlvalue &= ",@InvSiteLocRef_FullName"

                        End If

                        If itemSites.ReorderLevel <> "" Then

                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(itemSites.ReorderLevel, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",ReorderLevel"
                            sqlvalue &= ",@ReorderLevel"

                        End If

                        If itemSites.QuantityOnHand <> "" Then

                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(itemSites.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnHand"
                            sqlvalue &= ",@QuantityOnHand"

                        End If

                        If itemSites.QuantityOnPurchaseOrders <> "" Then

                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(itemSites.QuantityOnPurchaseOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnPurchaseOrders"
                            sqlvalue &= ",@QuantityOnPurchaseOrders"

                        End If

                        If itemSites.QuantityOnSalesOrders <> "" Then

                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(itemSites.QuantityOnSalesOrders, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnSalesOrders"
                            sqlvalue &= ",@QuantityOnSalesOrders"

                        End If

                        If itemSites.QuantityToBeBuiltByPendingBuildTxns <> "" Then

                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityToBeBuiltByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityToBeBuiltByPendingBuildTxns"
                            sqlvalue &= ",@QuantityToBeBuiltByPendingBuildTxns"

                        End If

                        If itemSites.QuantityRequiredByPendingBuildTxns <> "" Then

                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityRequiredByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityRequiredByPendingBuildTxns"
                            sqlvalue &= ",@QuantityRequiredByPendingBuildTxns"

                        End If

                        If itemSites.QuantityOnPendingTransfers <> "" Then

                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(itemSites.QuantityOnPendingTransfers, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",QuantityOnPendingTransfers"
                            sqlvalue &= ",@QuantityOnPendingTransfers"

                        End If

                        If itemSites.AssemblyBuildPoint <> "" Then

                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(itemSites.AssemblyBuildPoint, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",AssemblyBuildPoint"
                            sqlvalue &= ",@AssemblyBuildPoint"

                        End If

                        If itemSites.UserData <> "" Then

                            .Parameters.AddWithValue("@UserData", itemSites.UserData)
                            sqlFields &= ",UserData"
                            sqlvalue &= ",@UserData"

                        End If

                        'Complete the SQL statement.
                        sqlUpdate &= sqlFields & " ) VALUES ( " & sqlvalue & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    ' gRowsAdded is increased only after ExecuteNonQuery returns, so a rejected
                    ' insert is not counted.
                    commandMySQL.ExecuteNonQuery()

                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & itemSites.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, itemSites.ListID, Nothing)
            End Try
        Next

        ' Items pass for MySQL. It runs over the whole list after an itemsites write has been
        ' tried for every record.
        For Each itemSites As ItemSites In _itemSitesList
            'Delete from database before the insert
            'Crude function of delete from database and the insert new records.
            Try

                'Update screen, status and record count
                RaiseEvent StatusEvent("Sending to database: Item")

                'Handle cancel
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                Call DeleteListRecordFromDB("items", itemSites.ListID, False)

                'Insert Items operation that is derived from the main table
                'Build SQL statement
                sqlFields = ""
                sqlvalue = ""
                sqlUpdate = "INSERT INTO items ( "
                commandMySQL = New MySqlClient.MySqlCommand
                With commandMySQL
                    .Parameters.Clear()

                    'Must have
                    If itemSites.ListID <> "" Then

                        .Parameters.AddWithValue("@ListID", itemSites.ListID)
                        sqlFields &= "ListID"
                        sqlvalue &= "@ListID"

                    End If
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sqlFields &= ",TableName"
                    sqlvalue &= ",@TableName"
                    'Complete the SQL statement.
                    sqlUpdate &= sqlFields & " ) VALUES ( " & sqlvalue & " )"
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = sqlUpdate
                End With

                commandMySQL.ExecuteNonQuery()

                commandMySQL.Dispose()

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & itemSites.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, itemSites.ListID, Nothing)
            End Try
        Next
    End Sub

    '*****************************************************************************************************
    ' Populate the Oracle database
    '*****************************************************************************************************
    Private Sub OraclePopulate(_itemSitesList As List(Of ItemSites))
        ' Same two passes over oConnOracle. The SQL uses :name placeholders, and each
        ' OracleParameter is named without the colon.
        Dim sql As String = ""
        Dim sqlUpdate As String = ""
        Dim sqlFields As String = ""
        Dim sqlvalue As String = ""
        Dim CountRecords As Object = 0

        ' Open tables to be populated
        For Each itemSites As ItemSites In _itemSitesList
            Try


                'Update screen, status and record count
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Update screen, status and record count
                gRecordSent += 1
                sqlUpdate = ""
                RaiseEvent StatusEvent("Sending to database: ItemSites")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Count record count. 
                '1. If true update records. 
                '2. If not then add records.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' With only one parameter, the :ListID placeholder binds correctly whether the
                    ' command binds by name or by position.
                    sql = "SELECT COUNT(*) FROM itemsites WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sql, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(itemSites.ListID, "")))
                    ' Oracle returns COUNT(*) as a decimal number. The late-bound > 0 test below
                    ' compares it without conversion.
                    CountRecords = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If

                If CountRecords > 0 Then
                    'Perform an update
                    sqlUpdate = "UPDATE itemsites Set "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()


                        If itemSites.TimeCreated <> "" Then
                            ' Parameters are added in the same order their placeholders appear, so
                            ' the binding holds whether the command binds by position or by name.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(itemSites.TimeCreated)))
                            sqlUpdate &= "TimeCreated=:TimeCreated"
                        End If

                        If itemSites.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(itemSites.TimeModified)))
                            sqlUpdate &= ",TimeModified=:TimeModified"
                        End If

                        If itemSites.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", itemSites.EditSequence))
                            sqlUpdate &= ",EditSequence=:EditSequence"
                        End If

                        If itemSites.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_ListID", itemSites.ItemInvAssemblyRef_ListID))
                            sqlUpdate &= ",ItemInvAssemblyRef_ListID=:ItemInvAssemblyRef_ListID"
                        End If

                        If itemSites.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_FullName", itemSites.ItemInvAssemblyRef_FullName))
                            sqlUpdate &= ",ItemInvAssemblyRef_FullName=:ItemInvAssemblyRef_FullName"
                        End If

                        If itemSites.ItemInventoryRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInventoryRef_ListID", itemSites.ItemInventoryRef_ListID))
                            sqlUpdate &= ",ItemInventoryRef_ListID=:ItemInventoryRef_ListID"
                        End If

                        If itemSites.ItemInventoryRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInventoryRef_FullName", itemSites.ItemInventoryRef_FullName))
                            sqlUpdate &= ",ItemInventoryRef_FullName=:ItemInventoryRef_FullName"
                        End If

                        If itemSites.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", itemSites.InvSiteRef_ListID))
                            sqlUpdate &= ",InvSiteRef_ListID=:InvSiteRef_ListID"
                        End If

                        If itemSites.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", itemSites.InvSiteRef_FullName))
                            sqlUpdate &= ",InvSiteRef_FullName=:InvSiteRef_FullName"
                        End If

                        If itemSites.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", itemSites.InvSiteLocRef_ListID))
                            sqlUpdate &= ",InvSiteLocRef_ListID=:InvSiteLocRef_ListID"
                        End If

                        If itemSites.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", itemSites.InvSiteLocRef_FullName))
                            sqlUpdate &= ",InvSiteLocRef_FullName=:InvSiteLocRef_FullName"
                        End If

                        If itemSites.ReorderLevel <> "" Then
                            .Parameters.Add(New OracleParameter("ReorderLevel", Convert.ToDecimal(itemSites.ReorderLevel, Globalization.CultureInfo.InvariantCulture)))
                            sqlUpdate &= ",ReorderLevel=:ReorderLevel"
                        End If

                        If itemSites.QuantityOnHand <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnHand", Convert.ToDecimal(itemSites.QuantityOnHand, Globalization.CultureInfo.InvariantCulture)))
                            sqlUpdate &= ",QuantityOnHand=:QuantityOnHand"
                        End If

                        If itemSites.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnPurchaseOrders", Convert.ToDecimal(itemSites.QuantityOnPurchaseOrders, Globalization.CultureInfo.InvariantCulture)))
                            sqlUpdate &= ",QuantityOnPurchaseOrders=:QuantityOnPurchaseOrders"
                        End If

                        If itemSites.QuantityOnSalesOrders <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnSalesOrders", Convert.ToDecimal(itemSites.QuantityOnSalesOrders, Globalization.CultureInfo.InvariantCulture)))
                            sqlUpdate &= ",QuantityOnSalesOrders=:QuantityOnSalesOrders"
                        End If

                        If itemSites.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityToBeBuiltByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture)))
                            sqlUpdate &= ",QuantityToBeBuiltByPendingBuildTxns=:QuantityToBeBuiltByPendingBuildTxns"
                        End If

                        If itemSites.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityRequiredByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture)))
                            sqlUpdate &= ",QuantityRequiredByPendingBuildTxns=:QuantityRequiredByPendingBuildTxns"
                        End If

                        If itemSites.QuantityOnPendingTransfers <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnPendingTransfers", Convert.ToDecimal(itemSites.QuantityOnPendingTransfers, Globalization.CultureInfo.InvariantCulture)))
                            sqlUpdate &= ",QuantityOnPendingTransfers=:QuantityOnPendingTransfers"
                        End If

                        If itemSites.AssemblyBuildPoint <> "" Then
                            .Parameters.Add(New OracleParameter("AssemblyBuildPoint", Convert.ToDecimal(itemSites.AssemblyBuildPoint, Globalization.CultureInfo.InvariantCulture)))
                            sqlUpdate &= ",AssemblyBuildPoint=:AssemblyBuildPoint"
                        End If

                        ' Oracle stores an empty string as NULL, so in this database LSData ends
                        ' up NULL rather than empty.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        sqlUpdate &= ",LSData=:LSData"

                        If itemSites.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", itemSites.UserData))
                            sqlUpdate &= ",UserData=:UserData"
                        End If

                        ' ListID is added last, matching the WHERE placeholder that closes the
                        ' statement, which keeps positional binding in line.
                        .Parameters.Add(New OracleParameter("ListID", If(itemSites.ListID, "")))
                        sqlUpdate &= " WHERE ListID=:ListID"
                        sqlUpdate = sqlUpdate.Replace("UPDATE itemsites Set ,", "UPDATE itemsites Set ")

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandOracle.ExecuteNonQuery()

                    commandOracle.Dispose()
                    gRowsUpdated += 1

                Else
                    sqlFields = ""
                    sqlvalue = ""

                    'Build SQL statement
                    sqlUpdate = "INSERT INTO itemsites ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        'Insert record
                        If itemSites.ListID <> "" Then

                            ' As in the update, each parameter is added right after the check that
                            ' adds its column, so columns, placeholders and parameters share one
                            ' order.
                            .Parameters.Add(New OracleParameter("ListID", itemSites.ListID))
                            sqlFields &= "ListID"
                            sqlvalue &= ":ListID"

                        End If

                        If itemSites.TimeCreated <> "" Then

                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(itemSites.TimeCreated)))
                            sqlFields &= ",TimeCreated"
                            sqlvalue &= ",:TimeCreated"

                        End If

                        If itemSites.TimeModified <> "" Then

                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(itemSites.TimeModified)))
                            sqlFields &= ",TimeModified"
                            sqlvalue &= ",:TimeModified"

                        End If

                        If itemSites.EditSequence <> "" Then

                            .Parameters.Add(New OracleParameter("EditSequence", itemSites.EditSequence))
                            sqlFields &= ",EditSequence"
                            sqlvalue &= ",:EditSequence"

                        End If

                        If itemSites.ItemInvAssemblyRef_ListID <> "" Then

                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_ListID", itemSites.ItemInvAssemblyRef_ListID))
                            sqlFields &= ",ItemInvAssemblyRef_ListID"
                            sqlvalue &= ",:ItemInvAssemblyRef_ListID"

                        End If

                        If itemSites.ItemInvAssemblyRef_FullName <> "" Then

                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_FullName", itemSites.ItemInvAssemblyRef_FullName))
                            sqlFields &= ",ItemInvAssemblyRef_FullName"
                            sqlvalue &= ",:ItemInvAssemblyRef_FullName"

                        End If

                        If itemSites.ItemInventoryRef_ListID <> "" Then

                            .Parameters.Add(New OracleParameter("ItemInventoryRef_ListID", itemSites.ItemInventoryRef_ListID))
                            sqlFields &= ",ItemInventoryRef_ListID"
                            sqlvalue &= ",:ItemInventoryRef_ListID"

                        End If

                        If itemSites.ItemInventoryRef_FullName <> "" Then

                            .Parameters.Add(New OracleParameter("ItemInventoryRef_FullName", itemSites.ItemInventoryRef_FullName))
                            sqlFields &= ",ItemInventoryRef_FullName"
                            sqlvalue &= ",:ItemInventoryRef_FullName"

                        End If

                        If itemSites.InvSiteRef_ListID <> "" Then

                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", itemSites.InvSiteRef_ListID))
                            sqlFields &= ",InvSiteRef_ListID"
                            sqlvalue &= ",:InvSiteRef_ListID"

                        End If

                        If itemSites.InvSiteRef_FullName <> "" Then

                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", itemSites.InvSiteRef_FullName))
                            sqlFields &= ",InvSiteRef_FullName"
                            sqlvalue &= ",:InvSiteRef_FullName"

                        End If

                        If itemSites.InvSiteLocRef_ListID <> "" Then

                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", itemSites.InvSiteLocRef_ListID))
                            sqlFields &= ",InvSiteLocRef_ListID"
                            sqlvalue &= ",:InvSiteLocRef_ListID"

                        End If

                        If itemSites.InvSiteLocRef_FullName <> "" Then

                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", itemSites.InvSiteLocRef_FullName))
                            sqlFields &= ",InvSiteLocRef_FullName"
                            sqlvalue &= ",:InvSiteLocRef_FullName"

                        End If

                        If itemSites.ReorderLevel <> "" Then

                            .Parameters.Add(New OracleParameter("ReorderLevel", Convert.ToDecimal(itemSites.ReorderLevel, Globalization.CultureInfo.InvariantCulture)))
                            sqlFields &= ",ReorderLevel"
                            sqlvalue &= ",:ReorderLevel"

                        End If

                        If itemSites.QuantityOnHand <> "" Then

                            .Parameters.Add(New OracleParameter("QuantityOnHand", Convert.ToDecimal(itemSites.QuantityOnHand, Globalization.CultureInfo.InvariantCulture)))
                            sqlFields &= ",QuantityOnHand"
                            sqlvalue &= ",:QuantityOnHand"

                        End If

                        If itemSites.QuantityOnPurchaseOrders <> "" Then

                            .Parameters.Add(New OracleParameter("QuantityOnPurchaseOrders", Convert.ToDecimal(itemSites.QuantityOnPurchaseOrders, Globalization.CultureInfo.InvariantCulture)))
                            sqlFields &= ",QuantityOnPurchaseOrders"
                            sqlvalue &= ",:QuantityOnPurchaseOrders"

                        End If

                        If itemSites.QuantityOnSalesOrders <> "" Then

                            .Parameters.Add(New OracleParameter("QuantityOnSalesOrders", Convert.ToDecimal(itemSites.QuantityOnSalesOrders, Globalization.CultureInfo.InvariantCulture)))
                            sqlFields &= ",QuantityOnSalesOrders"
                            sqlvalue &= ",:QuantityOnSalesOrders"

                        End If

                        If itemSites.QuantityToBeBuiltByPendingBuildTxns <> "" Then

                            .Parameters.Add(New OracleParameter("QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityToBeBuiltByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture)))
                            sqlFields &= ",QuantityToBeBuiltByPendingBuildTxns"
                            sqlvalue &= ",:QuantityToBeBuiltByPendingBuildTxns"

                        End If

                        If itemSites.QuantityRequiredByPendingBuildTxns <> "" Then

                            .Parameters.Add(New OracleParameter("QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(itemSites.QuantityRequiredByPendingBuildTxns, Globalization.CultureInfo.InvariantCulture)))
                            sqlFields &= ",QuantityRequiredByPendingBuildTxns"
                            sqlvalue &= ",:QuantityRequiredByPendingBuildTxns"

                        End If

                        If itemSites.QuantityOnPendingTransfers <> "" Then

                            .Parameters.Add(New OracleParameter("QuantityOnPendingTransfers", Convert.ToDecimal(itemSites.QuantityOnPendingTransfers, Globalization.CultureInfo.InvariantCulture)))
                            sqlFields &= ",QuantityOnPendingTransfers"
                            sqlvalue &= ",:QuantityOnPendingTransfers"

                        End If

                        If itemSites.AssemblyBuildPoint <> "" Then

                            .Parameters.Add(New OracleParameter("AssemblyBuildPoint", Convert.ToDecimal(itemSites.AssemblyBuildPoint, Globalization.CultureInfo.InvariantCulture)))
                            sqlFields &= ",AssemblyBuildPoint"
                            sqlvalue &= ",:AssemblyBuildPoint"

                        End If

                        If itemSites.UserData <> "" Then

                            .Parameters.Add(New OracleParameter("UserData", itemSites.UserData))
                            sqlFields &= ",UserData"
                            sqlvalue &= ",:UserData"

                        End If

                        'Complete the SQL statement.
                        sqlUpdate &= sqlFields & " ) VALUES ( " & sqlvalue & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandOracle.ExecuteNonQuery()

                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & itemSites.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, itemSites.ListID, Nothing)
            End Try
        Next

        ' Items pass for Oracle. Its two parameters are added in the same order as the :ListID and
        ' :TableName placeholders.
        For Each itemSites As ItemSites In _itemSitesList
            'Delete from database before the insert
            'Crude function of delete from database and the insert new records.
            Try

                'Update screen, status and record count
                RaiseEvent StatusEvent("Sending to database: Item")

                'Handle cancel
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                Call DeleteListRecordFromDB("items", itemSites.ListID, False)

                'Insert Items operation that is derived from the main table
                'Build SQL statement
                sqlFields = ""
                sqlvalue = ""
                sqlUpdate = "INSERT INTO items ( "
                commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                With commandOracle
                    .Parameters.Clear()

                    'Must have
                    If itemSites.ListID <> "" Then

                        .Parameters.Add(New OracleParameter("ListID", itemSites.ListID))
                        sqlFields &= "ListID"
                        sqlvalue &= ":ListID"

                    End If
                    .Parameters.Add(New OracleParameter("TableName", TableNameDB))
                    sqlFields &= ",TableName"
                    sqlvalue &= ",:TableName"
                    'Complete the SQL statement.
                    sqlUpdate &= sqlFields & " ) VALUES ( " & sqlvalue & " )"
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = sqlUpdate
                End With

                commandOracle.ExecuteNonQuery()

                commandOracle.Dispose()

            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & itemSites.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, itemSites.ListID, Nothing)
            End Try
        Next
    End Sub

    '*****************************************************************************************************
    ' Walk through the returning object.
    '*****************************************************************************************************
    Private Sub WalkItemSitesQueryRs(_itemSitesList As List(Of ItemSites), Optional ByVal _Response As String = "")
        'Extract from the response string from QuickBooks
        Try

            'Handle cancel
            If gCancel Then Exit Sub

            'Load response string
            Dim XMLDoc As New XmlDocument
            ' A reply passed in is used when one is given. Otherwise gResponse is parsed, which is
            ' how the single-request paths call this with one argument.
            If _Response <> "" Then
                ' LoadXml throws on malformed text. The empty Catch below absorbs that, and the
                ' list comes back unchanged.
                XMLDoc.LoadXml(_Response)
            Else
                XMLDoc.LoadXml(gResponse)
            End If

            'Single records in the response string
            Dim xReslist As XmlNodeList = XMLDoc.GetElementsByTagName(TableNameQB & "QueryRs")
            'Check the error code (This is a system error)

            If xReslist.Count > 0 Then

                ' The first ItemSitesQueryRs element is stored in the global gResponseNode,
                ' replacing whatever an earlier parse left there.
                gResponseNode = xReslist.Item(0)
                ' gStatusCode is read from the global, not from this reply's attributes. A
                ' negative value skips the record walk entirely.
                If Convert.ToInt32(gStatusCode) < 0 Then
                Else

                    'Drill into the response string to retrieve single item site record
                    Dim xTableNameRetList As XmlNodeList = gResponseNode.SelectNodes("//" & TableNameQB & "Ret")

                    ' A path starting with "//" searches from the document root, not just under
                    ' gResponseNode. Every ItemSitesRet in the reply is walked, in document order.
                    For r = 0 To xTableNameRetList.Count - 1

                        'Handle cancel
                        If gCancel Then Exit Sub
                        ' Each Ret is handed to WalkItemSitesRet, which adds one ItemSites to the
                        ' caller's list. Records added before a failure stay in the list.
                        Dim xTableNameRet As XmlNode = xTableNameRetList.Item(r)
                        'Walk through that single Item record
                        Call WalkItemSitesRet(xTableNameRet, _itemSitesList)

                    Next r

                End If

            End If

        Catch ex As Exception

        End Try
    End Sub

    '*****************************************************************************************************
    ' Walk through each record returned and pull data from the record.
    '*****************************************************************************************************
    Public Sub WalkItemSitesRet(ByVal ItemSitesRet As XmlNode, ByRef _itemSitesList As List(Of ItemSites))

        ' Being Public, this can be called with any ItemSitesRet node. A Nothing node, or gCancel
        ' being set, adds nothing to the list.
        Try

            'Handle cancel
            If gCancel Then Exit Sub

            'Handle empty record
            If ItemSitesRet Is Nothing Then Exit Sub

            'Dimension class record
            Dim itemSits = New ItemSites

            'Loop through each record going into the table. 
            '''''''''''''''''''''''''''''''''''' Walk ItemSits
            With itemSits
                ' Each value is read only when its child element exists. A missing element leaves
                ' the field at its "" default, which the writers then skip.
                If Not ItemSitesRet.SelectSingleNode("./ListID") Is Nothing Then .ListID = ItemSitesRet.SelectSingleNode("./ListID").InnerText
                If Not ItemSitesRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = ItemSitesRet.SelectSingleNode("./TimeCreated").InnerText
                If Not ItemSitesRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = ItemSitesRet.SelectSingleNode("./TimeModified").InnerText
                If Not ItemSitesRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = ItemSitesRet.SelectSingleNode("./EditSequence").InnerText
                ' QuickBooks element names map to shorter field names: ItemInventoryAssemblyRef
                ' fills ItemInvAssemblyRef_*, InventorySiteRef fills InvSiteRef_*, and
                ' InventorySiteLocationRef fills InvSiteLocRef_*.
                If Not ItemSitesRet.SelectSingleNode("./ItemInventoryAssemblyRef") Is Nothing Then
                    ' The inner ListID and FullName are read only when the Ref element itself is
                    ' present. A record without this Ref leaves both fields empty.
                    If Not ItemSitesRet.SelectSingleNode("./ItemInventoryAssemblyRef/ListID") Is Nothing Then .ItemInvAssemblyRef_ListID = ItemSitesRet.SelectSingleNode("./ItemInventoryAssemblyRef/ListID").InnerText
                    If Not ItemSitesRet.SelectSingleNode("./ItemInventoryAssemblyRef/FullName") Is Nothing Then .ItemInvAssemblyRef_FullName = ItemSitesRet.SelectSingleNode("./ItemInventoryAssemblyRef/FullName").InnerText
                End If
                ' A record can carry the assembly Ref, the inventory Ref, both or neither, and
                ' each one is copied on its own.
                If Not ItemSitesRet.SelectSingleNode("./ItemInventoryRef") Is Nothing Then
                    If Not ItemSitesRet.SelectSingleNode("./ItemInventoryRef/ListID") Is Nothing Then .ItemInventoryRef_ListID = ItemSitesRet.SelectSingleNode("./ItemInventoryRef/ListID").InnerText
                    If Not ItemSitesRet.SelectSingleNode("./ItemInventoryRef/FullName") Is Nothing Then .ItemInventoryRef_FullName = ItemSitesRet.SelectSingleNode("./ItemInventoryRef/FullName").InnerText
                End If
                If Not ItemSitesRet.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                    If Not ItemSitesRet.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then .InvSiteRef_ListID = ItemSitesRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                    If Not ItemSitesRet.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then .InvSiteRef_FullName = ItemSitesRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                End If
                ' The site location Ref is read the same way. A record with no location leaves
                ' both InvSiteLocRef fields empty.
                If Not ItemSitesRet.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                    If Not ItemSitesRet.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = ItemSitesRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                    If Not ItemSitesRet.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = ItemSitesRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                End If
                ' Quantities are kept as the raw InnerText. They are converted to Decimal only in
                ' the writers, using the invariant culture.
                If Not ItemSitesRet.SelectSingleNode("./ReorderLevel") Is Nothing Then .ReorderLevel = ItemSitesRet.SelectSingleNode("./ReorderLevel").InnerText
                If Not ItemSitesRet.SelectSingleNode("./QuantityOnHand") Is Nothing Then .QuantityOnHand = ItemSitesRet.SelectSingleNode("./QuantityOnHand").InnerText
                If Not ItemSitesRet.SelectSingleNode("./QuantityOnPurchaseOrders") Is Nothing Then .QuantityOnPurchaseOrders = ItemSitesRet.SelectSingleNode("./QuantityOnPurchaseOrders").InnerText
                If Not ItemSitesRet.SelectSingleNode("./QuantityOnSalesOrders") Is Nothing Then .QuantityOnSalesOrders = ItemSitesRet.SelectSingleNode("./QuantityOnSalesOrders").InnerText
                If Not ItemSitesRet.SelectSingleNode("./QuantityToBeBuiltByPendingBuildTxns") Is Nothing Then .QuantityToBeBuiltByPendingBuildTxns = ItemSitesRet.SelectSingleNode("./QuantityToBeBuiltByPendingBuildTxns").InnerText
                If Not ItemSitesRet.SelectSingleNode("./QuantityRequiredByPendingBuildTxns") Is Nothing Then .QuantityRequiredByPendingBuildTxns = ItemSitesRet.SelectSingleNode("./QuantityRequiredByPendingBuildTxns").InnerText
                If Not ItemSitesRet.SelectSingleNode("./QuantityOnPendingTransfers") Is Nothing Then .QuantityOnPendingTransfers = ItemSitesRet.SelectSingleNode("./QuantityOnPendingTransfers").InnerText
                If Not ItemSitesRet.SelectSingleNode("./AssemblyBuildPoint") Is Nothing Then .AssemblyBuildPoint = ItemSitesRet.SelectSingleNode("./AssemblyBuildPoint").InnerText
            End With
            ' The record is added only after every field has been read, so an exception partway
            ' through leaves this record out of the list entirely.
            _itemSitesList.Add(itemSits)

        Catch ex As Exception

        End Try
    End Sub

End Class
