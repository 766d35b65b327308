' Queries QuickBooks for credit-card refund records and loads them into a database table. Three
' query functions each build one ARRefundCreditCardQueryRq with a different filter, send it, and
' parse a successful reply into the shared aRRefundCreditCardList; on every failure they return a
' new empty list and report through errorMsg and ErrorEvent. Populate first asks for a record
' count, then either fetches everything in one request and writes it, or hands large loads to
' PopulateBlockMultiThreat. That function runs GetRecordsFromQb on a background thread, which
' pages through QuickBooks and queues parsed batches while the calling thread dequeues and writes
' them. Both threads share the queues, the counters and the global response and status fields, and
' gCancel is checked between steps.
Imports System.Collections.Generic
Imports Enumerations
Imports System.Threading

Partial Public Class ARRefundCreditCards


    ''' <summary>
    ''' Returns refunds whose account filter matches FullNameWithChildren. Every path returns a
    ''' list, never Nothing: either a fresh empty list or the parsed field list.
    ''' </summary>
    Public Function GetARRefundCreditCardByAccountFullNameWithChildren(ByVal FullNameWithChildren As String,
                        Optional ByVal IncludeLineItems As Boolean = False,
                        Optional ByVal MaxReturned As Integer = Nothing,
                        Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)
        Try
            ' The connection test runs before the field list is reset, so a call with no
            ' connection leaves aRRefundCreditCardList holding the previous query's results.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)
            End If
            ' The field is replaced on each call and is the same object returned on success, so a
            ' caller holds it only until the next query or Populate swaps in a new list.
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim XMLListStatus As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")
                ' An Integer parameter defaulted to Nothing becomes 0, so MaxReturned is written
                ' only for a positive value: 25 adds the element, while 0 or -1 omits it.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                ' qbXML expects child elements in schema order, so MaxReturned stays before the
                ' filter aggregate and IncludeLineItems after it.
                .OpenAggregateOnly("AccountFilter", "", "", "")
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("AccountFilter")
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                .EndAggregate("ARRefundCreditCardQueryRq")
                ' The reply text lands in the global gResponse, which Populate and the worker
                ' thread also write.
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel set while the request was in flight discards the reply even if one arrived.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If
            ' An empty reply means the send produced nothing; the message is built from the global
            ' gError and gStatusMessage.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            Else
                GetAttributes(TableNameQB)
                ' Only the string code "0" counts as success, and the status properties are copied
                ' only then. Any other code, including a warning, returns an empty list.
                If gStatusCode = "0" Then
                    StatusCode = gStatusCode
                    StatusSeverity = gStatusSeverity
                    StatusMessage = gStatusMessage
                    WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)
                    Return aRRefundCreditCardList
                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of ARRefundCreditCard)
                End If
            End If
        Catch ex As Exception
            ' errorMsg is ByRef, so the caller sees this text as well as the ErrorEvent listeners.
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as the account query, but filters on a reference number with a match rule.
    ''' </summary>
    Public Function GetARRefundCreditCardByRefNumberMatch(ByVal RefNumber As String,
            ByVal MatchCriterion As qbMatchCriterion,
            Optional ByVal IncludeLineItems As Boolean = False,
            Optional ByVal MaxReturned As Integer = Nothing,
            Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)
            End If
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim XMLListStatus As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("RefNumberFilter", "", "", "")
                ' The enum value is written as its XML tag, looked up through gEnum for the
                ' qbMatchCriterion type, not as its numeric code.
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(enumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                ' MatchCriterion is written before RefNumber inside the filter, matching the
                ' schema order.
                .CreateElement("RefNumber", RefNumber)
                .EndAggregate("RefNumberFilter")
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                .EndAggregate("ARRefundCreditCardQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            Else
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    StatusCode = gStatusCode
                    StatusSeverity = gStatusSeverity
                    StatusMessage = gStatusMessage
                    WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)
                    Return aRRefundCreditCardList
                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of ARRefundCreditCard)
                End If
            End If
        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try
    End Function
    ''' <summary>
    ''' Same flow, but returns refunds whose reference numbers fall between the two bounds.
    ''' </summary>
    Public Function GetARRefundCreditCardByRefNumberRange(ByVal FromRefNumber As String,
            ByVal ToRefNumber As String,
            Optional ByVal IncludeLineItems As Boolean = False,
            Optional ByVal MaxReturned As Integer = Nothing,
            Optional ByRef errorMsg As String = "") As List(Of ARRefundCreditCard)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ARRefundCreditCard)
            End If
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            Dim XMLListStatus As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ARRefundCreditCardQueryRq", "", "", "")
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("RefNumberRangeFilter", "", "", "")
                ' Both bounds are always written, whatever their values.
                .CreateElement("FromRefNumber", FromRefNumber)
                .CreateElement("ToRefNumber", ToRefNumber)
                .EndAggregate("RefNumberRangeFilter")
                If IncludeLineItems Then .CreateElement("IncludeLineItems", "1")
                .EndAggregate("ARRefundCreditCardQueryRq")
                gResponse = .NewSendRequest
            End With
            gXmlBuilder = New XMLBLDR()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ARRefundCreditCard)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ARRefundCreditCard)
            Else
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    StatusCode = gStatusCode
                    StatusSeverity = gStatusSeverity
                    StatusMessage = gStatusMessage
                    WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)
                    Return aRRefundCreditCardList
                Else
                    errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                    RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                    Return New List(Of ARRefundCreditCard)
                End If
            End If
        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ARRefundCreditCard)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only after records were written and AppendEndQuery ran; every other path
    ''' returns False after logging or raising CancelEvent.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating " & TableNameQB & " Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating " & TableNameQB & " Table.")
            ' The sent counter is reset here and again just before the single-request write.
            gRecordSent = 0
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Its result is read back through gRetCount, which the branches below test as a
            ' string.
            GetRecordCount(TableNameQB, qbTableName.ARRefundCreditCard)
            ' A count of "0" skips all loading and falls through to the status-message check at
            ' the end, which logs a warning or an error and returns False.
            If gRetCount = "0" Then
                'When no records were found in querie, NO Response is build
            Else

                ' If the count does not parse, the code silently takes the single-request path.
                ' For example, with AmountRecordsPerQuery 500, a count of 1200 goes to block
                ' loading, while 300 or exactly 500 stays here.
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
                ' Fetches the whole table in one request, with the reply left in gResponse.
                SendRequestToQB(TableNameQB, qbTableName.ARRefundCreditCard)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                    Return False
                Else
                    GetAttributes(TableNameQB)
                    ' A non-zero status code leaves both If blocks and reaches the final message
                    ' check.
                    If gStatusCode = "0" Then
                        ' The raw reply is traced before parsing, so it is kept even if parsing
                        ' throws.
                        TracePopulateSave(TableNameQB, "")
                        WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)

                        RaiseEvent StatusEvent("Sending records to database")
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return False
                        End If

                        'When Append checked in settings and not create table from scratch, let start with deleting the data away before adding
                        AppendStartQuery(TableNameDB)
                        If Not OpenDatabaseConnection() Then
                            glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName, False)
                            RaiseEvent CancelEvent()
                            Return False
                        End If
                        ' With "del" and create-from-scratch the table is recreated; with "del"
                        ' alone its rows are deleted. Any other gAppendData value keeps the
                        ' existing rows.
                        If gAppendData = "del" And gCreateTablesFromScratch Then
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                            DeleteRecordFromDB(TableNameDB, True)
                        End If

                        ' The count from GetRecordCount is replaced by the number actually parsed,
                        ' so progress is measured against real rows.
                        gtotalRecord = aRRefundCreditCardList.Count

                        gRecordSent = 0
                        SendResponseToDatabase(aRRefundCreditCardList)
                        ' A cancel during the write returns False without AppendEndQuery.
                        If gCancel Then
                            Return False
                        End If
                        AppendEndQuery(TableNameDB)
                        Return True
                    End If
                End If
            End If
            ' This exact status text is logged as a warning, covering an empty table or one the
            ' QuickBooks version lacks. Every other message is logged as an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, TableNameQB & " is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  " & TableNameQB & "   Table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
            ' The exception is both logged and recorded through NewError before returning False.
            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Producer/consumer load: a background thread fetches and parses batches into
    ''' mARRefundCreditCardParsedQueue while this thread prepares the table and writes each parsed
    ''' batch. The connection is opened while the first request is in flight; the table is cleared
    ''' only once the first batch has been parsed.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim StrippedResponse As String = ""
        ' temp starts from the count Populate read and drops by AmountRecordsPerQuery for each
        ' batch taken. For example, 1200 records at 500 per query go 700, 200, then -300, so three
        ' batches are written.
        Dim temp As Integer = gtotalRecord
        Dim RecordsThread As Thread = Nothing

        Try
            ' Both queues and the record counter are recreated before the worker starts, because
            ' the worker reads them from its first step.
            mResponseQueue = New Queue(Of String)
            mARRefundCreditCardParsedQueue = New Queue(Of List(Of ARRefundCreditCard))
            mRecordCount = 0

            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The worker starts before the database connection is opened, so the first request
            ' overlaps the connection setup.
            RecordsThread = New Thread(AddressOf GetRecordsFromQb)
            RecordsThread.Start()

            'When Append unchecked in settings, No delete should take place
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName, False)
                ' If the connection fails, the worker is aborted so it stops fetching.
                RecordsThread.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only once the first block has been read from QuickBooks.
            If Not FirstBlockParsed(RecordsThread, Function() mARRefundCreditCardParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            ' Clearing waits until a batch exists, so a first fetch that fails leaves the existing
            ' table untouched.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            'When Append unchecked in settings, When popup showed immediately put that data away
            AppendStartQuery(TableNameDB)

            Do
                If gCancel Then
                    RecordsThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Continue Do jumps to the Loop While test with temp unchanged, so this keeps
                ' polling, with a short wait, until the worker enqueues a batch, cancel is set or
                ' the worker has stopped. A worker that read every record ends the loop normally.
                If mARRefundCreditCardParsedQueue.Count = 0 Then
                    ' An empty queue with a dead worker ends normally only if the worker counted
                    ' every record. gtotalRecord may have been reset by the worker from its first
                    ' page, while temp still uses the count Populate read.
                    If Not RecordsThread.IsAlive AndAlso mARRefundCreditCardParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat " & TableNameQB & "  Table. Record retrieval stopped before all records were received.", gMyName, False)
                        Return False
                    End If
                    ' Continue Do leaves temp unchanged, so the loop keeps polling in 10 ms steps.
                    Thread.Sleep(10)
                    Continue Do
                End If
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RecordsThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' temp drops by the configured page size, not by the size of the batch dequeued.
                temp = temp - gTask.AmountRecordsPerQuery
                ' The lock uses the same queue object the worker locks when it enqueues.
                SyncLock mARRefundCreditCardParsedQueue
                    aRRefundCreditCardList = mARRefundCreditCardParsedQueue.Dequeue()
                End SyncLock
                SendResponseToDatabase(aRRefundCreditCardList)
                ' A fresh list is assigned after each write, so the next dequeue does not reuse
                ' the list just sent.
                aRRefundCreditCardList = New List(Of ARRefundCreditCard)

            Loop While temp > 0
            ' A cancel seen after the loop skips AppendEndQuery.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            ' The worker may not exist yet if the exception came before it was created.
            If RecordsThread IsNot Nothing Then
                RecordsThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            ' The error trace is saved in addition to the log entry and NewError record.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs on the background thread. It fetches the first page, sets the totals from it, then
    ''' keeps fetching pages through the iterator until the counted records reach gtotalRecord.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim ParsedResponse As New List(Of ARRefundCreditCard)
        Try
            ' True with no iterator ID starts the iterator; later calls pass False and gIteratorID
            ' to continue it.
            GetRecordAndDataStart(TableNameQB, qbTableName.ARRefundCreditCard, True, "")
            ' A failed first fetch only logs and exits; the consumer then sees a dead worker with
            ' an empty queue.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb " & TableNameQB & "  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            ' Each reply passes through mResponseQueue: it is enqueued, peeked for the trace, then
            ' dequeued for parsing, so this method leaves it empty after each page.
            mResponseQueue.Enqueue(gResponse)
            ' The total becomes this page's count plus the iterator's remaining count: 500
            ' returned and 700 remaining gives 1200. Non-numeric text makes Integer.Parse throw,
            ' which the Catch logs.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            'Fills et list when thread was not aborted
            WalkARRefundCreditCardQueryRs(ParsedResponse, mResponseQueue.Dequeue, False)
            ' The enqueue is locked because the consumer dequeues from the other thread.
            SyncLock mARRefundCreditCardParsedQueue
                mARRefundCreditCardParsedQueue.Enqueue(ParsedResponse)
            End SyncLock
            ParsedResponse = New List(Of ARRefundCreditCard)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            ' The loop stops once mRecordCount, summed from each page's returned count, reaches
            ' the total.
            Do While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' Waits in 100 ms steps while more than 10 parsed batches are queued.
                Do While mARRefundCreditCardParsedQueue.Count > 10
                    Thread.Sleep(100)
                Loop

                ' Uses the iterator ID left by the previous call to fetch the next page.
                GetRecordAndDataStart(TableNameQB, qbTableName.ARRefundCreditCard, False, gIteratorID)

                mResponseQueue.Enqueue(gResponse)
                ParsedResponse = New List(Of ARRefundCreditCard)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkARRefundCreditCardQueryRs(ParsedResponse, mResponseQueue.Dequeue, False)
                SyncLock mARRefundCreditCardParsedQueue
                    mARRefundCreditCardParsedQueue.Enqueue(ParsedResponse)
                End SyncLock

                ' The count is added after the batch is queued.
                mRecordCount += Integer.Parse(gRetCount)
            Loop

        Catch ex As Exception
            ' An abort from the consumer, or a run cancelled through gCancel, ends the worker
            ' without a log entry; any other exception is logged and recorded through NewError.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            Else
                glog.LogEntry(gError, "ErrorGetRecordsFromQb " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
                NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
            End If
        End Try
    End Sub
End Class
