' Loads QuickBooks Bill records into a database table, either from one request or page by page
' through a QuickBooks iterator. Populate checks the record count first and, when it exceeds
' gTask.AmountRecordsPerQuery, hands off to PopulateBlock, which fetches and writes each page in
' turn, or to PopulateBlockMultiThreat, where GetRecordsFromQb fetches and parses pages on a
' second thread into mBillParsedQueue while the calling thread writes them. Each load path opens
' the database, clears or recreates the table when gAppendData is "del", and writes between
' AppendStartQuery and AppendEndQuery. RefreshFromQB first removes bills QuickBooks reports as
' deleted, then writes the changed ones. Each QuickBooks call's results are read right after it
' from shared globals such as gResponse, gRetCount, gIteratorRemainingCount and gStatusCode, so
' the order of calls and reads matters.
Imports System.Threading
Imports Enumerations

Partial Public Class Bills

    ''' <summary>
    ''' Used both as the QuickBooks table name in every request and as the prefix of log, status and
    ''' error text.
    ''' </summary>
    Public Const TableNameQB As String = NameOf(Bill) '9/23/2019 this variable can'tbe static, 
    'used to be used in populate as Bill but Nameof function evaluate the memeber as shown


    Public Function ContinueRecordAndDataBlock(Optional ByRef errorMsg As String = "",
                                      Optional ByRef TotalRecordNumber As Integer = 0,
                                      Optional ByRef ReturnedRecordNumber As Integer = 0,
                                      Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of Bill)


        ' Returns the next page for the iterator in gIteratorID as a queue, for callers that page
        ' on their own after an iterator has been started. Every failure returns an empty queue,
        ' and errorMsg says why. "Completed" means nothing is left rather than an error. The ByRef
        ' arguments report the totals after the page is read.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New Queue(Of Bill)
            End If

            ' A count that is not a number makes Integer.Parse throw, so that case ends in the
            ' Catch block as an error rather than as "Completed".
            If Integer.Parse(gIteratorRemainingCount) <= 0 Then
                errorMsg = "Completed"
                RaiseEvent StatusEvent("Completed")
                Return New Queue(Of Bill)
            End If

            Dim billListL As New List(Of Bill)
            Dim bilQ As New Queue(Of Bill)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Bill)
            End If

            GetRecordAndDataStart(TableNameQB, qbTableName.Bill, False, gIteratorID)

            ' gtotalRecord is only read here, so TotalRecordNumber is whatever the last start or
            ' count query left in it.
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount is added to and never reset by this method, so ReturnedRecordNumber is
            ' a running total: pages of 100 and then 100 report 100 and then 200.
            mRecordCount += Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Bill)
            End If

            ' Parses the response left in gResponse by the call above. Nothing in between may
            ' issue another QuickBooks request.
            WalkBillQueryRs(billListL, gResponse, False, False)

            ' The queue keeps the order in which the response listed the bills.
            For Each bil In billListL
                bilQ.Enqueue(bil)
            Next
            Return bilQ
        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of Bill)


        End Try
    End Function

    ''' <summary>
    ''' Picks single request or paged load from the count. If the existence check gives "0", it
    ''' skips to the status-message handling at the end. Otherwise, with 1000 records per query,
    ''' 2500 records go to a paged path and 800 are loaded from one request. A count that does not
    ''' parse also falls through to the single request.
    ''' </summary>
    Public Function Populate() As Boolean


        'this function will populate table Bill which is name Bill
        'in QuickBooks with the same name.

        Try
            glog.LogEntry(gInfo, "Populating " & TableNameQB & " Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating " & TableNameQB & " Table.")
            gRecordSent = 0
            billList = New List(Of Bill)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Check if record >0
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.Bill)

            ' The empty branch sends a zero count straight to the status-message checks below,
            ' which return False.
            If gRetCount = "0" Then
            Else
                GetRecordCount(TableNameQB, qbTableName.Bill)

                ' TryParse writes straight into gtotalRecord and leaves 0 there when the text is
                ' not a number, so the single-request path is taken.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        'Populate Block is used when calling GetRecord and data multiple time until RemainingRecordNumber equals zero
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If
                End If

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB(TableNameQB, qbTableName.Bill)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty response is reported as a table that is unsupported or was open in
                ' QuickBooks, and no database work is done.
                If gResponse = "" Then
                    glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                    NewError(TableNameQB, NameOf(Populate), "Table is not supported for your version of QuickBooks or it was open on QuickBooks at the moment that was queried.", "", Nothing)

                    Return False
                End If

                GetAttributes(TableNameQB)

                ' A status code of "0" is the only case that writes data. Any other code falls
                ' through to the status-message checks below.
                If gStatusCode = "0" Then
                    'Only trace the orginal XML. Dont trace Parse 

                    TracePopulateSave(TableNameQB, "")
                    WalkBillQueryRs(billList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    AppendStartQuery(TableNameDB)
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName, False)

                        RaiseEvent CancelEvent()
                        Return False

                    End If
                    ' "del" with gCreateTablesFromScratch recreates the table, and "del" without
                    ' it deletes the existing rows. Any other gAppendData value leaves the
                    ' existing rows in place before the new ones are written.
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then

                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then

                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' Progress is measured against the bills actually parsed, not the count query,
                    ' so gtotalRecord is reset to the list size.
                    gtotalRecord = billList.Count
                    gRecordSent = 0

                    SendResponseToDatabase(billList)

                    ' A cancel during the write returns without AppendEndQuery, so the end query
                    ' only runs for complete loads.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            ' Compared as exact text. The "no matching object" message is logged only as a
            ' warning, while any other message is also recorded through NewError.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, TableNameQB & " is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)

                Return False
            Else
                glog.LogEntry(gError, "Error Populating " & " " & TableNameQB & "   Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, NameOf(Populate), "Error Populating " & " " & TableNameQB & "   Table. " & gStatusMessage, "", Nothing)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, NameOf(Populate), "Error Populating " & " " & TableNameQB & "   Table. " & ex.Message, "", Nothing)

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Runs the paged load as producer and consumer. GetRecordsFromQb queues one parsed list per
    ''' page, and this thread writes them in order until the expected count is used up, the fetch
    ''' ends, or cancel is set.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim CompanyFileName As String = ""
        ' Keeps the count-query total as a countdown, because the fetch thread later overwrites
        ' gtotalRecord. With 2500 records and 1000 per query it goes 1500, 500, -500, so the loop
        ' stops after the third page.
        Dim TotalRecordExpected As Integer = gtotalRecord
        Dim GetRecordsThread As Thread = Nothing
        Try


            ' These queues and counters must be reset before the thread starts, because the thread
            ' reads and writes them at once.
            mResponseQueue = New Queue(Of String)
            mBillParsedQueue = New Queue(Of List(Of Bill))
            mRecordCount = 0
            billList = New List(Of Bill)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Pages are fetched and parsed on this thread while the caller writes pages; the table
            ' is cleared only once the first page is parsed. The two sides share mBillParsedQueue,
            ' with one parsed list per page.
            GetRecordsThread = New Thread(AddressOf GetRecordsFromQb)
            GetRecordsThread.Start()

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName, False)
                ' Stops the fetch thread so it does not keep querying QuickBooks with nothing left
                ' to write the pages.
                GetRecordsThread.Abort()

                RaiseEvent CancelEvent()
                Return False

            End If
            ' The table is cleared only once the first block has been read from QuickBooks.
            If Not FirstBlockParsed(GetRecordsThread, Function() mBillParsedQueue.Count, TableNameQB) Then
                ' A False from FirstBlockParsed raises CancelEvent only when cancel caused it. Any
                ' other failure just returns False.
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch = True Then

                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then

                DeleteRecordFromDB(TableNameDB, True)
            End If

            AppendStartQuery(TableNameDB)

            Do While True
                If gCancel Then
                    GetRecordsThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Waits briefly until the fetch thread has queued a parsed page. Cancel is checked
                ' on every pass so the wait can still be stopped. Once the fetch thread has ended
                ' with nothing left to write, the loop ends; a fetch that failed before reading
                ' every record ends the load without the end query.
                If mBillParsedQueue.Count = 0 Then
                    If Not GetRecordsThread.IsAlive AndAlso mBillParsedQueue.Count = 0 Then
                        ' The fetch thread sets both values: mRecordCount from each page's
                        ' returned count and gtotalRecord from the first reply. Equal or greater
                        ' means every record was read.
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat " & TableNameQB & "  Table. Fetch stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    Thread.Sleep(10)
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    GetRecordsThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Counts down by the page size, not by the bills in the page, so a short last page
                ' still brings it to zero or below.
                TotalRecordExpected -= gTask.AmountRecordsPerQuery

                ' The fetch thread enqueues on the same queue, so the dequeue is locked. The Count
                ' checks above read without the lock, which is enough to know whether a page is
                ' waiting.
                SyncLock mBillParsedQueue
                    billList = mBillParsedQueue.Dequeue()
                End SyncLock
                ' Writing happens outside the lock, so the fetch thread can queue the next page
                ' during a slow database write.
                SendResponseToDatabase(billList)

                ' A new list is made for each page, so the written page is not reused for the next
                ' one.
                billList = New List(Of Bill)

                If TotalRecordExpected <= 0 Then
                    Exit Do
                End If
            Loop

            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            ' The fetch thread is stopped on any error here, so it cannot keep filling the queue
            ' after the load has failed.
            If GetRecordsThread IsNot Nothing Then
                GetRecordsThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, NameOf(PopulateBlockMultiThreat), ex.Message, "", Nothing)

            TraceErrorSave(TableNameQB, "")

            Return False

        End Try
    End Function
    ''' <summary>
    ''' The fetch side of the threaded load. It starts the iterator, sets gtotalRecord to returned
    ''' plus remaining records, and then requests further pages until mRecordCount reaches that
    ''' total. Each reply is traced, parsed and queued as one list per page. The loop ends quietly
    ''' on cancel, and errors go to the log.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim billListL As New List(Of Bill)

        Try
            GetRecordAndDataStart(TableNameQB, qbTableName.Bill, True, "")
            ' An empty first reply ends the thread with nothing queued and mRecordCount still 0.
            ' The writing loop then finds the thread dead with too few records and returns False.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb " & TableNameQB & "  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If


            mResponseQueue.Enqueue(gResponse)
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount) 'qb has no way to know how many records in qb cloud, therefore, this is the best we can do.
            ' With 1000 returned and 1500 remaining, gtotalRecord becomes 2500 and mRecordCount
            ' 1000, so the loop below fetches until 2500 have been counted.
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek())
            WalkBillQueryRs(billListL, mResponseQueue.Dequeue(), False, False)
            SyncLock mBillParsedQueue
                mBillParsedQueue.Enqueue(billListL)
            End SyncLock
            billListL = New List(Of Bill)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then

                Exit Sub
            End If

            Do While mRecordCount < gtotalRecord
                If gCancel Then
                    Exit Sub
                End If

                ' Holds back while more than ten parsed pages are waiting to be written, which
                ' limits how many pages sit in memory.
                Do While mBillParsedQueue.Count > 10
                    Thread.Sleep(100)
                Loop

                ' Continues the iterator that the first call opened, using the ID that call left
                ' in gIteratorID.
                GetRecordAndDataStart(TableNameQB, qbTableName.Bill, False, gIteratorID)

                mResponseQueue.Enqueue(gResponse)

                billListL = New List(Of Bill)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek())

                WalkBillQueryRs(billListL, mResponseQueue.Dequeue(), False, False)

                SyncLock mBillParsedQueue
                    mBillParsedQueue.Enqueue(billListL)
                End SyncLock

                ' The count is added only after the page is queued, so the writing loop never sees
                ' the total reached before the last page is available.
                mRecordCount += Integer.Parse(gRetCount)

            Loop
        Catch ex As Exception
            ' An abort from the writing thread or a cancel counts as a normal stop. Any other
            ' error is logged and recorded through NewError.
            If ex.Message.Contains("Thread was being aborted") = True Or gCancel Then
                Exit Sub
            End If


            glog.LogEntry(gError, "ErrorGetRecordsFromQb " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, NameOf(GetRecordsFromQb), ex.Message, "", Nothing)


        End Try


    End Sub

    ''' <summary>
    ''' The single-threaded paged load. It starts the iterator, checks the first reply with
    ''' FirstReplyIsGood, and only then opens the database and clears or recreates the table, so a
    ''' bad first reply leaves the existing data untouched. Each further page is fetched, parsed and
    ''' written before the next request.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        'this function will populate records from Table Bill

        Try


            gRecordSent = 0
            mRecordCount = 0

            billList = New List(Of Bill)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If


            GetRecordAndDataStart(TableNameQB, qbTableName.Bill, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            WalkBillQueryRs(billList, gResponse, False, False)
            RaiseEvent StatusEvent("Sending records to database")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName, False)

                RaiseEvent CancelEvent()
                Return False

            End If
            If gAppendData = "del" And gCreateTablesFromScratch = True Then

                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then

                DeleteRecordFromDB(TableNameDB, True)
            End If
            AppendStartQuery(TableNameDB)
            SendResponseToDatabase(billList)

            ' The total is set from the first reply: 1000 returned plus 1500 remaining gives 2500.
            ' The loop then fetches pages of 1000 and 500.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount) 'qb has no way to know how many records in qb cloud, therefore, this is the best we can do.
            mRecordCount += Integer.Parse(gRetCount)
            ' Traces the running number of records read after each page, not the XML.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Do While mRecordCount < gtotalRecord

                billList = New List(Of Bill)
                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.Bill, False, gIteratorID)


                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count is added before parsing, so the loop's end test depends only on
                ' QuickBooks' returned count, not on how many bills were parsed.
                mRecordCount += Integer.Parse(gRetCount)

                WalkBillQueryRs(billList, gResponse, False, False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(billList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Loop

            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block " & TableNameQB & "  Table. " & ex.Message & ". Method: PopulateBlock", gMyName, False)
            NewError(TableNameQB, NameOf(PopulateBlock), ex.Message, "", Nothing)
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Updates the table in place: no table clear and no start or end query. Deleted transactions
    ''' are removed first, then the records from the refresh request are written with mRefreshing
    ''' set. A "no matching object" reply means nothing changed and returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean


        'this function will RefreshFromQB table Bill which is name Bill
        'in QuickBooks with the same name.

        Try
            glog.LogEntry(gInfo, "Refreshing " & TableNameQB & " Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing " & TableNameQB & " Table.")
            gRecordSent = 0
            billList = New List(Of Bill)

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
            ' Runs before the refresh query. Its own errors are logged inside it and do not stop
            ' the refresh.
            HandlesDeletedTxnFromQB()

            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Bill)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, NameOf(RefreshFromQB), "Table is not supported for your version of QuickBooks or it was open on QuickBooks at the moment that was queried.", "", Nothing)

                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                'Only trace the orginal XML. Dont trace RefreshFromQB 

                TraceRefreshSave(TableNameQB)
                WalkBillQueryRs(billList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                gtotalRecord = billList.Count
                gRecordSent = 0

                ' mRefreshing is True only while this write runs, so SendResponseToDatabase can
                ' tell a refresh from a full populate.
                mRefreshing = True
                SendResponseToDatabase(billList)
                mRefreshing = False

                If gCancel Then
                    Return False
                End If
                Return True
            End If


            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, TableNameQB & " table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)

                Return False

            ElseIf gStatusMessage = TableNameQB & " table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                NewError(TableNameQB, NameOf(RefreshFromQB), gStatusMessage, "", Nothing)

                Return False
            Else

                glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, NameOf(RefreshFromQB), gStatusMessage, "", Nothing)

                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, NameOf(RefreshFromQB), ex.Message, "", Nothing)

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes from the database every bill QuickBooks lists as deleted. For each TxnID the child
    ''' rows in the four line and link tables are removed before the bill row. When
    ''' DeleteTxnRecordFromDB sets invalid, the deleted transaction's data is logged under
    ''' "TxnDeleted". Errors are logged and not rethrown.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.Bill)

            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then

                WalkTxnDeletedRetQueryRs()

                Dim invalid As Boolean = False
                For Each txnToDelete As TxnDeletedRet In gTxnDeletedRetList
                    ' Child rows go first, keyed by the same TxnID, so no line or link rows are
                    ' left pointing at a removed bill.
                    DeleteChildRecordFromDB("linkedtxnret", txnToDelete.TxnID)
                    DeleteChildRecordFromDB("expenselineret", txnToDelete.TxnID)
                    DeleteChildRecordFromDB("itemlineret", txnToDelete.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", txnToDelete.TxnID)
                    DeleteTxnRecordFromDB(TableNameDB, txnToDelete.TxnID, invalid)
                    If invalid = True Then
                        glog.LogEntry(gInfo, CStr(txnToDelete.PrintData()), "TxnDeleted", False)
                    End If
                Next

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB " & TableNameQB & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, NameOf(HandlesDeletedTxnFromQB), ex.Message, "", Nothing)

        End Try
    End Sub
End Class
