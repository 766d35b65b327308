Imports System.Xml

Partial Public Class VendorCredits
    Public vendorCreditList As New List(Of VendorCredit)
    Public vendorCreditListToUpd As New List(Of VendorCredit)
    Public Const TableNameQB As String = "VendorCredit"
    ' Set while RefreshFromQB or a modify's refresh writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    Public Const TableNameDB As String = "vendorcredit"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.VendorCredit
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    Public Delegate Sub StatusEventEventHandler(Mesg As String)
    Public Delegate Sub RecordEventEventHandler(recordSent As Integer, totalRecords As Integer)
    Public Delegate Sub CancelEventEventHandler()

    'Once populate or refresh is completed, will send Status messages to consumer application
    Public Event StatusEvent As StatusEventEventHandler
    'Once populate or refresh has completed, will send total records populated/refreshed to consumer application
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    'Once populate is completed Increment records processed
    Private mRecordCount As Integer = 0
    'Queue storing xml produced from QuickBooks of all VendorCredit records
    Private mResponseQueue As New Queue(Of String)
    'Queue that takes VendorCredit objects from mResponseQueue
    Private mVendorCreditParsedQueue As New Queue(Of List(Of VendorCredit))

#Region "Populate"

    ''' <summary>
    ''' Returns True only after records reach the database, and False on cancel, an empty response,
    ''' a QuickBooks error or an exception. A count above AmountRecordsPerQuery goes to a paged
    ''' path, and any other count uses a single request.
    ''' </summary>
    Public Function Populate() As Boolean

        Try
            Call glog.LogEntry(gInfo, "Populating VendorCredit Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating VendorCredit Table.")
            'initialize Record Sent
            gRecordSent = 0

            vendorCreditList = New List(Of VendorCredit)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordCount(TableNameQB, Enumerations.qbTableName.VendorCredit)

            ' A zero count skips every query and falls to the status-message check at the end,
            ' which tells an empty table apart from a failure.
            If gRetCount <> "0" Then
                ' If the count does not parse, or fits in one query, the single-request path below
                ' is used.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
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
                Call SendRequestToQB(TableNameQB, Enumerations.qbTableName.VendorCredit)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    Call glog.LogEntry(gError, "VendorCredit: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                Call GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    'Save the Response to the database and parse if parse = True.
                    Call TracePopulateSave(TableNameQB, "")
                    Call WalkVendorCreditQueryRs(vendorCreditList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    If OpenDatabaseConnection() = False Then
                        Call glog.LogEntry(gError, "Error Populating VendorCredit Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    Call AppendStartQuery(TableNameDB)
                    'Create or Delete records from the database here

                    'Delete the records in the database of this type, or clear table if full populate.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        ' The table is cleared only after QuickBooks data has been parsed, so a
                        ' cancel or an empty response up to here leaves existing rows in place.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        Call DeleteRecordFromDB(TableNameDB, True)
                    End If


                    ' Progress totals are reset to the parsed list size, so the count from
                    ' GetRecordCount is not used for progress here.
                    gtotalRecord = vendorCreditList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(vendorCreditList)
                    If gCancel Then
                        Return False
                    End If
                    Call AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            ' This exact QuickBooks status text means there are no records, and it is logged as a
            ' warning rather than an error. The result is still False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                Call glog.LogEntry(gWarning, "VendorCredit is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                Call glog.LogEntry(gError, "Error Populating  VendorCredit   Table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            Call glog.LogEntry(gError, "Error Populating VendorCredit  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Populate", ex.Message, "", Nothing)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Consumer side of a two-thread load: GetRecordsFromQb fetches and parses pages into
    ''' mVendorCreditParsedQueue, and this loop writes each parsed page to the database.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim primaryKey As String = ""
        ' Each dequeued batch counts as a full AmountRecordsPerQuery. For example, 2500 records at
        ' 1000 per query go 2500, 1500, 500, -500, so the loop ends after the third batch.
        Dim tempRecordCount As Integer = gtotalRecord 'Will use field as a placeholder until it is populated by GetRecordsFromQb thread 
        Dim gGetrecordAndDataStartThread As Threading.Thread = Nothing

        Try
            'Initialize
            mResponseQueue = New Queue(Of String)
            mVendorCreditParsedQueue = New Queue(Of List(Of VendorCredit))
            mRecordCount = 0
            vendorCreditList = New List(Of VendorCredit)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The producer starts before the table is cleared and the connection opened, so
            ' fetching overlaps that setup.
            gGetrecordAndDataStartThread = New Threading.Thread(AddressOf GetRecordsFromQb)
            gGetrecordAndDataStartThread.Start()


            'Open or Create connection for the badatabase. Needs to happen outside of the second thred because when any conection is created, 
            '65535 bytes of private heap memory gets allocated and not realeased until ODBC unload progress exits which does not happen until 
            'the end of the program. 
            'Create or Delete records from the database here

            If OpenDatabaseConnection() = False Then
                Call glog.LogEntry(gError, "Error Populating VendorCredit Table. NO database connection.", gMyName, False)
                gGetrecordAndDataStartThread.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only once the producer has parsed its first page.
            If Not FirstBlockParsed(gGetrecordAndDataStartThread, Function() mVendorCreditParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            'Delete the records in the database of this type, or clear table if full populate.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                Call DeleteRecordFromDB(TableNameDB, True)
            End If


            Call AppendStartQuery(TableNameDB)

            Do While True
                'Dequeue and Send to DB
                If gCancel Then
                    ' Aborting the producer raises "Thread was being aborted" in it, which
                    ' GetRecordsFromQb swallows without logging an error.
                    gGetrecordAndDataStartThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Nothing has been parsed yet, so the queue is checked again after a short wait
                ' until the producer enqueues a batch. Once the producer has ended with nothing
                ' left to write, the loop ends; a producer that failed before reading every record
                ' ends the load without the end query.
                If mVendorCreditParsedQueue.Count = 0 Then
                    If Not gGetrecordAndDataStartThread.IsAlive AndAlso mVendorCreditParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit Do
                        Call glog.LogEntry(gError, "Populate Block MultiThreat VendorCredit  Table. Reader stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    Threading.Thread.Sleep(10)
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    gGetrecordAndDataStartThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                tempRecordCount -= gTask.AmountRecordsPerQuery
                SyncLock mVendorCreditParsedQueue
                    vendorCreditList = mVendorCreditParsedQueue.Dequeue
                End SyncLock

                SendResponseToDatabase(vendorCreditList)

                ' A fresh list is assigned so vendorCreditList no longer refers to the batch just
                ' sent.
                vendorCreditList = New List(Of VendorCredit)

                If tempRecordCount <= 0 Then
                    Exit Do
                End If
            Loop

            If gCancel Then
                Return False
            End If
            Call AppendEndQuery(TableNameDB)

            Return True
        Catch ex As Exception
            If gGetrecordAndDataStartThread IsNot Nothing Then
                gGetrecordAndDataStartThread.Abort()
            End If

            Call glog.LogEntry(gError, "Populate Block MultiThreat VendorCredit  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            Call TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Producer thread: walks the QuickBooks iterator page by page, and each page is traced, parsed
    ''' and enqueued for PopulateBlockMultiThreat.
    ''' </summary>
    Private Sub GetRecordsFromQb()

        'Object collection queue
        Dim tvendorCreditList As New List(Of VendorCredit)
        Try

            ' True starts a new iterator, and later calls pass False with gIteratorID to continue
            ' it.
            Call GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.VendorCredit, True, "")
            If gResponse = "" Then
                Call glog.LogEntry(gError, "ErrorGetRecordsFromQb VendorCredit  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If


            'Populate the Respons Queue
            mResponseQueue.Enqueue(gResponse)

            ' The total is redefined from the first page. For example, 1000 returned plus 1500
            ' remaining gives 2500, which replaces the earlier record count.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount holds the records fetched so far, and the loop below runs until it
            ' reaches gtotalRecord.
            mRecordCount = Integer.Parse(gRetCount)

            'Save the Response to the database and parse if parse = True.
            Call TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            ' Peek and then Dequeue hand the same response string to the trace and to the parser.
            Call WalkVendorCreditQueryRs(tvendorCreditList, mResponseQueue.Dequeue, False, False)

            'Enqueue the record set
            SyncLock mVendorCreditParsedQueue
                mVendorCreditParsedQueue.Enqueue(tvendorCreditList)
            End SyncLock
            tvendorCreditList = New List(Of VendorCredit)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Exit Sub
            End If

            While mRecordCount < gtotalRecord

                If gCancel Then
                    Exit Sub
                End If

                'Check the Parsed Queue size If > 10, sleep for 100 ms and continue
                While mVendorCreditParsedQueue.Count > 10
                    Threading.Thread.Sleep(100)
                End While

                Call GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.VendorCredit, False, gIteratorID)
                'Populate the Respons Queue
                mResponseQueue.Enqueue(gResponse)

                'Parse
                tvendorCreditList = New List(Of VendorCredit)

                'Save the Response to the database and parse if parse = True.
                Call TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                Call WalkVendorCreditQueryRs(tvendorCreditList, mResponseQueue.Dequeue, False, False)

                'Enqueue the record set
                SyncLock mVendorCreditParsedQueue
                    mVendorCreditParsedQueue.Enqueue(tvendorCreditList)
                End SyncLock

                ' If a page returns zero records, mRecordCount stops growing and the loop does not
                ' end by count.
                mRecordCount += Integer.Parse(gRetCount)

            End While

        Catch ex As Exception
            ' An abort from the consumer, or a cancel, ends the thread quietly, and any other
            ' exception is logged and recorded.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            Else
                Call glog.LogEntry(gError, "ErrorGetRecordsFromQb VendorCredit  Table. " & ex.Message, gMyName, False)
                Call NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Single-thread paging: each page is fetched, parsed and written before the next is requested,
    ''' and cancel is checked between steps.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try
            'Initialize Record Sent
            gRecordSent = 0
            mRecordCount = 0
            vendorCreditList = New List(Of VendorCredit)

            'Request from QuickBooks
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Starts the iterator, and the first page is written before gtotalRecord is recomputed
            ' from it.
            Call GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.VendorCredit, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If Not FirstReplyIsGood(TableNameQB) Then Return False

            Call WalkVendorCreditQueryRs(vendorCreditList, "", False, False)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Create or Delete records from the database here

            If OpenDatabaseConnection() = False Then
                Call glog.LogEntry(gError, "Error Populating VendorCredit Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            'Delete the records in the database of this type, or clear table if full populate.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                ' In this path the table is cleared only after the first page arrived with status
                ' 0, so a cancel or a failed first page leaves existing rows untouched.
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                Call DeleteRecordFromDB(TableNameDB, True)
            End If


            Call AppendStartQuery(TableNameDB)
            SendResponseToDatabase(vendorCreditList)

            ' gRetCount and gIteratorRemainingCount come from the first page, and later pages add
            ' only their returned count.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)

            Call TracePopulateSave(TableNameQB, mRecordCount.ToString)

            While mRecordCount < gtotalRecord
                'Initialize for each loop
                vendorCreditList = New List(Of VendorCredit)

                'Request from QuickBooks
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                Call GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.VendorCredit, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count is added before parsing, so a parse exception still leaves the page
                ' counted.
                mRecordCount += Integer.Parse(gRetCount)
                Call WalkVendorCreditQueryRs(vendorCreditList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(vendorCreditList)
                Call TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While
            If gCancel Then
                Return False
            End If
            Call AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            Call glog.LogEntry(gError, "Error Populating Block VendorCredit  Table. " & ex.Message & ". Method: PopulateBlock", gMyName, False)
            Call NewError(TableNameQB, "Populating Block", ex.Message, "", Nothing)
            Return False
        End Try

    End Function
#End Region

#Region "Refresh"
    ''' <summary>
    ''' Loads only changed records and writes them without clearing the table. Returns False when
    ''' nothing changed, as well as on errors.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try
            Call glog.LogEntry(gInfo, "Refreshing VendorCredit Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing VendorCredit Table.")
            'initialize Record Sent
            gRecordSent = 0

            vendorCreditList = New List(Of VendorCredit)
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

            ' Runs before the changed-record query, so it finishes before the new data is
            ' requested.
            Call HandlesDeletedTxnFromQB()

            Call SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.VendorCredit)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                Call glog.LogEntry(gError, "VendorCredit: " & gStatusMessage, gMyName, False)
                Return False
            End If
            Call GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                'Save the Response to the database and parse if parse = True.
                Call TraceRefreshSave(TableNameQB)
                Call WalkVendorCreditQueryRs(vendorCreditList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = vendorCreditList.Count
                gRecordSent = 0

                ' Every item line's ItemRef_ListID from the returned credits is added to
                ' gTxnLineItemIDKEY before the records are sent.
                For Each memo As VendorCredit In vendorCreditList
                    For Each expense As ItemLineRet In memo.itemLineRetList
                        gTxnLineItemIDKEY.Add(expense.ItemRef_ListID)
                    Next
                Next


                mRefreshing = True
                SendResponseToDatabase(vendorCreditList)
                mRefreshing = False

                If gCancel Then
                    Return False
                End If
                Return True
            End If

            ' Both message forms mean no changes since the last run. They are logged as info but
            ' still return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                Call glog.LogEntry(gInfo, "VendorCredit table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "VendorCredit table. A query request did not find a matching object in QuickBooks" Then
                Call glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                Call glog.LogEntry(gError, "Error Refreshing VendorCredit table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            Call glog.LogEntry(gError, "Error Refreshing VendorCredit table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Refreshing", ex.Message, "", Nothing)
            Return False

        End Try

    End Function
#End Region

End Class
