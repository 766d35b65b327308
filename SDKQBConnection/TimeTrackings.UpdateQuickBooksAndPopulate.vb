' Sends time-tracking changes to QuickBooks and reads time-tracking records back, either page by
' page for a caller or in bulk into a database table. UpdateQuickBooks routes each record by its
' Operation to a delete, AddSetRecords or UpdateRecords, then parses the response into the list it
' returns. StartRecordAndDataBlock opens an iterator and ContinueRecordAndDataBlock pages through
' it using the iterator id and counts held in shared globals, so Start must run first. Populate
' loads the whole table and hands off to PopulateBlock or PopulateBlockMultiThreat when the record
' count exceeds the per-query amount. The methods pass results through shared globals such as
' gResponse, gStatusCode and gCancel, which helpers set and the code reads straight after each
' call.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic

Partial Public Class TimeTrackings
    

    'Multithreading

    Public Function UpdateQuickBooks(_timeTracking As TimeTracking, Optional _timeTrackingList As List(Of TimeTracking) = Nothing) As List(Of TimeTracking)
        ' Returns only the parsed add and update results. Failed records are written to errorList
        ' through NewError and left out, so the returned list can be shorter than the input.
        Try
            ' Without a connection nothing is sent. ErrorEvent is raised and an empty list is
            ' returned.
            If gConnected = False Then
                RaiseEvent ErrorEvent(TableNameQB + " table: Error: No QuickBooks connection was found")
                Return New List(Of TimeTracking)()
            End If

            If (gCancel) Then
                RaiseEvent CancelEvent()
                Return New List(Of TimeTracking)()
            End If

            Dim timeTrackingUpdatedList As New List(Of TimeTracking)
            Dim tempTimeTrackingParsedList As New List(Of TimeTracking)
            ' requestID starts at 1 and goes up once per record on every path, including deletes,
            ' skips and exceptions. Each record therefore gets its own request number in input
            ' order.
            Dim requestID As Integer = 1
            ' The caller's list is copied, so adding _timeTracking does not change it; the single
            ' record is processed last. For example, a list of 3 plus one record gives 4 requests
            ' numbered 1 to 4.
            Dim tempTimeTrackingList As List(Of TimeTracking) = New List(Of TimeTracking)()
            If Not IsNothing(_timeTrackingList) Then
                tempTimeTrackingList = New List(Of TimeTracking)(_timeTrackingList)
            End If
            If Not IsNothing(_timeTracking) Then tempTimeTrackingList.Add(_timeTracking)

            For Each tempTimeTracking As TimeTracking In tempTimeTrackingList
                Try
                    ' Clearing the shared response globals for each record keeps the previous
                    ' record's response from being read as this record's result.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' The parsed record is a new object built from the response, so the caller's
                    ' UserData is held in gUserData and copied back onto it below.
                    gUserData = tempTimeTracking.UserData
                    tempTimeTrackingParsedList = New List(Of TimeTracking)

                    ' A cancel in the middle of the loop returns an empty list, so records already
                    ' sent in this call are not returned.
                    If (gCancel) Then
                        RaiseEvent CancelEvent()
                        Return New List(Of TimeTracking)()
                    End If

                    ' Operations are compared in lower case, so "Delete" and "DELETE" both match.
                    ' A delete is sent without reading its response, and nothing is added to the
                    ' returned list.
                    If (LCase(tempTimeTracking.Operation) = "delete") Then
                        DeleteTxnRecordFromQB(tempTimeTracking.TxnID, TableNameQB)
                        requestID += 1
                        Continue For
                    End If
                    ' An Operation other than add, update or delete leaves gResponse empty, so the
                    ' check below skips the record without recording an error.
                    If (LCase(tempTimeTracking.Operation) = "add") Then
                        AddSetRecords(tempTimeTracking, requestID)
                    End If

                    If (LCase(tempTimeTracking.Operation) = "update") Then
                        UpdateRecords(tempTimeTracking, requestID)
                    End If

                    ' gResponse stays empty when validation or XML building stopped before
                    ' sending. Such records are skipped; a validation failure was already recorded
                    ' by AddSetRecords or UpdateRecords, so it gets no second, empty error here.
                    If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                        If gResponse <> "" Or gResponseQBError <> "" Then NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, tempTimeTracking.TxnID, errorList)
                        requestID += 1
                        Continue For
                    End If

                    ' The two flags tell the parser whether the response came from an add or an
                    ' update.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        WalkTimeTrackingQueryRs(tempTimeTrackingParsedList, gResponse, LCase(tempTimeTracking.Operation) = "add", LCase(tempTimeTracking.Operation) = "update")
                    End If

                    ' First throws when the response parsed to no records. That exception is
                    ' caught below and recorded as this record's error.
                    If (LCase(tempTimeTracking.Operation) = "add") Then
                        tempTimeTrackingParsedList.First().Operation = "Added"
                    ElseIf (LCase(tempTimeTracking.Operation) = "update") Then
                        tempTimeTrackingParsedList.First().Operation = "Updated"
                    End If
                    tempTimeTrackingParsedList.First.UserData = gUserData
                    timeTrackingUpdatedList.Add(tempTimeTrackingParsedList.First)
                    requestID += 1
                Catch ex As Exception
                    ' One record's failure is recorded and the loop continues with the next
                    ' record.
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, tempTimeTracking.TxnID, errorList)
                    requestID += 1
                End Try
            Next
            Return timeTrackingUpdatedList
        Catch ex As Exception
            ' An error outside the per-record handling ends the whole call with an empty list,
            ' even if some records were already sent.
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent(TableNameQB + " table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of TimeTracking)()
        End Try
    End Function


    ''' <summary>
    ''' Builds the request on the shared gXmlBuilder in order: header, record body, footer. If the
    ''' body reports an error, the method stops before the footer and the send, leaving gResponse
    ''' empty and the message in gResponseQBError for UpdateQuickBooks to record. A validation
    ''' failure is recorded here and nothing is sent.
    ''' </summary>
    Private Sub AddSetRecords(_tempTimeTracking As TimeTracking, _requestID As Integer)
        Try
            Dim errorMessage As String = ""

            errorMessage = _tempTimeTracking.CheckBeforeSend_AddRq()
            If errorMessage = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                Dim XMLError As String = _tempTimeTracking.BuildXml_AddRq()
                If XMLError <> "" Then
                    gResponseQBError = XMLError
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                ' GetAttributesFromAddRs fills gStatusCode, gStatusSeverity and gStatusMessage.
                ' These are copied onto this collection's status properties and also read later by
                ' UpdateQuickBooks.
                GetAttributesFromAddRs(TableNameQB)
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
            Else
                'Error Occurred. Handler Error. 
                NewError(TableNameQB, "AddRecords", errorMessage, _tempTimeTracking.TxnID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempTimeTracking.TxnID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the modify request in a loop. After each send, status code 3200 makes the code parse
    ''' the response, copy the returned EditSequence onto the record and build and send the request
    ''' again. Any other code ends the loop.
    ''' </summary>
    Private Sub UpdateRecords(_tempTimeTracking As TimeTracking, _requestID As Integer)
        Try
            Dim errorMessage As String = ""

            errorMessage = _tempTimeTracking.CheckBeforeSend_ModRq()
            If errorMessage = "" Then
                While True
                    ' The header is rebuilt on every pass, so each retry sends a complete request
                    ' carrying the new EditSequence.
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    Dim XMLError As String = _tempTimeTracking.BuildXml_ModRq()
                    If XMLError <> "" Then
                        gResponseQBError = XMLError
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)

                    If (gStatusCode = "3200") Then
                        Dim timeTrackingParsedList As New List(Of TimeTracking)
                        WalkTimeTrackingQueryRs(timeTrackingParsedList, gResponse, False, True)
                        ' First throws if the response parsed to no records. The catch below
                        ' records that under this record's TxnID.
                        _tempTimeTracking.EditSequence = timeTrackingParsedList.First.EditSequence
                    Else
                        Exit While
                    End If
                End While

                ' These status values are copied after the loop, so they reflect the last attempt
                ' only.
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
            Else
                'Error Occurred. Handler Error. 
                NewError(TableNameQB, "UpdateRecords", errorMessage, _tempTimeTracking.TxnID, errorList)
            End If

        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempTimeTracking.TxnID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a new iterator query with MaxReturnedPerRequest records per page and returns the first
    ''' page as a queue. The ByRef arguments report progress. Failures return an empty queue, with
    ''' errorMsg set where the code assigns it.
    ''' </summary>
    Public Function StartRecordAndDataBlock(MaxReturnedPerRequest As Integer, Optional ByRef errorMsg As String = "", Optional ByRef TotalRecordNumber As Integer = 0, Optional ByRef ReturnedRecordNumber As Integer = 0,
                              Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of TimeTracking)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB + " table: Error: No QuickBooks connection was found")
                Return New Queue(Of TimeTracking)()
            End If
            Dim timeTrackingParsedList As New List(Of TimeTracking)
            Dim timeTrackingParsedQueue As New Queue(Of TimeTracking)
            
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of TimeTracking)()
            End If
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.TimeTracking, True, "")
            ' Total is this page plus what remains: 100 returned with 250 remaining gives 350.
            ' Integer.Parse throws on an empty or non-numeric count, which the catch turns into an
            ' error message and an empty queue.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount is reset to this page's count, so calling Start again restarts the
            ' running total that Continue builds on.
            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount
            If (gCancel) Then
                RaiseEvent CancelEvent()
                Return New Queue(Of TimeTracking)()
            End If
            WalkTimeTrackingQueryRs(timeTrackingParsedList, gResponse, False, False)
            For Each intimeTracking As TimeTracking In timeTrackingParsedList
                timeTrackingParsedQueue.Enqueue(intimeTracking)
            Next

            Return timeTrackingParsedQueue
        Catch ex As Exception
            errorMsg = (TableNameQB + " table. ErrorExceptionMessage: " + ex.Message)
            RaiseEvent ErrorEvent(TableNameQB + " table. ErrorExceptionMessage: " + ex.Message)
            Return New Queue(Of TimeTracking)()
        End Try
    End Function

    ''' <summary>
    ''' Needs StartRecordAndDataBlock first, because it reuses gIteratorID and gtotalRecord set
    ''' there. With 350 records in pages of 100, successive calls bring ReturnedRecordNumber to 200,
    ''' 300 and 350. The next call returns an empty queue with errorMsg "Completed".
    ''' </summary>
    Public Function ContinueRecordAndDataBlock(Optional ByRef errorMsg As String = "", Optional ByRef TotalRecordNumber As Integer = 0, Optional ByRef ReturnedRecordNumber As Integer = 0,
                              Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of TimeTracking)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB + " table: Error: No QuickBooks connection was found")
                Return New Queue(Of TimeTracking)()
            End If

            ' An empty queue can mean either the end or an error. errorMsg is "Completed" only at
            ' the end of the iteration.
            If Integer.Parse(gIteratorRemainingCount) <= 0 Then
                errorMsg = "Completed"
                RaiseEvent StatusEvent("Completed")
                Return New Queue(Of TimeTracking)()
            End If

            Dim timeTrackingParsedList As New List(Of TimeTracking)
            Dim timeTrackingParsedQueue As New Queue(Of TimeTracking)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of TimeTracking)()
            End If

            ' Start passed True and an empty id; this call passes False and the saved gIteratorID.
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.TimeTracking, False, gIteratorID)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' Unlike in Start, the count is added to the running total rather than replacing it.
            mRecordCount += Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount
            If (gCancel) Then
                RaiseEvent CancelEvent()
                Return New Queue(Of TimeTracking)()
            End If
            WalkTimeTrackingQueryRs(timeTrackingParsedList, gResponse, False, False)
            For Each intimeTracking As TimeTracking In timeTrackingParsedList
                timeTrackingParsedQueue.Enqueue(intimeTracking)
            Next
            Return timeTrackingParsedQueue
        Catch ex As Exception
            errorMsg = (TableNameQB + " table. ErrorExceptionMessage: " + ex.Message)
            RaiseEvent ErrorEvent(TableNameQB + " table. ErrorExceptionMessage: " + ex.Message)
            Return New Queue(Of TimeTracking)()
        End Try
    End Function
    ''' <summary>
    ''' Loads the whole table into the database and returns True only when every step finished. A
    ''' count of "0" skips to the status-message checks at the end, which log and return False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating TimeTracking Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating TimeTracking Table.")
            gRecordSent = 0

            timeTrackingList = New List(Of TimeTracking)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.TimeTracking)

            'No record in table
            If gRetCount = "0" Then
            Else
                'There are records in table
                GetRecordCount(TableNameQB, Enumerations.qbTableName.TimeTracking)


                ' When the count exceeds AmountRecordsPerQuery, the work goes to a paged path. For
                ' example, with 500 per query, 1200 records take a block path and 300 records use
                ' the single request below. If the count does not parse, gtotalRecord becomes 0
                ' and the single request is used.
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
                ' Sends one request for all records. Its response is checked and parsed below.
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.TimeTracking)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "TimeTracking: " + gStatusMessage, gMyName, False)
                    Return False
                End If
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then

                    ' The response is traced before it is parsed and before the database is
                    ' touched.
                    TracePopulateSave(TableNameQB, "")
                    WalkTimeTrackingQueryRs(timeTrackingList, "", False, False)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' On this path AppendStartQuery runs before the database connection is opened
                    ' and the table is cleared. The multithreaded path calls it after both.
                    AppendStartQuery(TableNameDB)

                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating TimeTracking Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' gAppendData "del" empties the target first: the table is recreated when
                    ' gCreateTablesFromScratch is set, and otherwise its rows are deleted. Any
                    ' other value appends to the existing rows.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    'Populate Table
                    gtotalRecord = timeTrackingList.Count
                    ' gtotalRecord and gRecordSent are reset to the parsed count and zero just
                    ' before the write.
                    gRecordSent = 0
                    SendResponseToDatabase(timeTrackingList)
                    ' A cancel during the write returns False without AppendEndQuery and without
                    ' raising CancelEvent.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            ' The exact status text separates an empty or unsupported table, logged as a warning,
            ' from other failures logged as errors. Both return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "TimeTracking is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  TimeTracking   Table. " + gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating TimeTracking  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Populate", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Works as a consumer. GetRecordsFromQb fetches and parses pages on another thread while this
    ''' one clears the table, opens the database and writes each parsed batch. The table is deleted
    ''' or recreated only after the first page has arrived.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        ' TotalRecord is a countdown that drops by AmountRecordsPerQuery per batch, not by the
        ' batch's real size. With 1200 records and 500 per query it goes 700, 200, -300, so the
        ' loop ends after the third batch.
        Dim TotalRecord As Integer = gtotalRecord
        Dim TaskQbAccess As Threading.Thread = Nothing
        Try
            ' The shared queues and counter are replaced before the fetch thread starts, so no
            ' batch from an earlier run can be written.
            mResponseQueue = New Queue(Of String)
            mTimeTrackingParsedQueue = New Queue(Of List(Of TimeTracking))
            mRecordCount = 0

            timeTrackingList = New List(Of TimeTracking)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' GetRecordsFromQb runs on a plain thread. This method stops it with Abort on cancel,
            ' on a failed connection and on an exception.
            TaskQbAccess = New Threading.Thread(AddressOf GetRecordsFromQb)
            TaskQbAccess.Start()
            ' The table is cleared only once the first page has been parsed and the connection is
            ' open, so a failed query or connection leaves the existing rows in place.
            If Not FirstBlockParsed(TaskQbAccess, Function() mTimeTrackingParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating TimeTracking Table. NO database connection.", gMyName, False)
                TaskQbAccess.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            AppendStartQuery(TableNameDB)


            ' With Option Strict Off, 1 converts to True, so the loop ends only through Exit While
            ' or Return.
            While (1)
                If gCancel Then
                    TaskQbAccess.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Waits briefly and loops again until the fetch thread has queued a batch. Once the
                ' fetch thread has ended with nothing left to write, the loop ends; a fetch that
                ' failed before reading every record ends the load without the end query.
                If mTimeTrackingParsedQueue.Count = 0 Then
                    If Not TaskQbAccess.IsAlive AndAlso mTimeTrackingParsedQueue.Count = 0 Then
                        ' mRecordCount and gtotalRecord are both set by the fetch thread. Reaching
                        ' the total means every page was read before the thread ended.
                        If mRecordCount >= gtotalRecord Then Exit While
                        glog.LogEntry(gError, "Populate Block MultiThreat TimeTracking  Table. Fetch stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    Threading.Thread.Sleep(10)
                    Continue While
                End If

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    TaskQbAccess.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                TotalRecord = TotalRecord - gTask.AmountRecordsPerQuery
                ' The lock keeps Dequeue from overlapping the fetch thread's Enqueue. The Count
                ' checks above are made outside the lock and only decide whether to wait.
                SyncLock mTimeTrackingParsedQueue
                    timeTrackingList = mTimeTrackingParsedQueue.Dequeue
                End SyncLock
                ' Each batch is dropped after it is written, so at most one batch is held here at
                ' a time.
                SendResponseToDatabase(timeTrackingList)
                timeTrackingList = New List(Of TimeTracking)
                If TotalRecord <= 0 Then
                    Exit While
                End If
            End While

            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            If TaskQbAccess IsNot Nothing Then TaskQbAccess.Abort()
            glog.LogEntry(gError, "Populate Block MultiThreat TimeTracking  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs on the fetch thread and fills mTimeTrackingParsedQueue with one parsed list per page.
    ''' The first page starts the iterator and sets the totals. Later pages continue it through
    ''' gIteratorID until mRecordCount reaches gtotalRecord. Each response passes through
    ''' mResponseQueue, being enqueued, traced and dequeued in turn.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim parsedList As New List(Of TimeTracking)
        Try
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.TimeTracking, True, "")
            If gResponse <> "" Then GetAttributes(TableNameQB)
            ' A failed first page ends the thread without queueing anything. FirstBlockParsed in
            ' the consumer then sees no batch from a finished thread.
            If gResponse = "" OrElse gStatusCode <> "0" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb TimeTracking  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If

            mResponseQueue.Enqueue(gResponse)
            ' For example, 500 returned with 700 remaining sets the total to 1200 and the count to
            ' 500. Two more pages of 500 and 200 then end the loop.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkTimeTrackingQueryRs(parsedList, mResponseQueue.Dequeue, False, False)
            SyncLock mTimeTrackingParsedQueue
                mTimeTrackingParsedQueue.Enqueue(parsedList)
            End SyncLock
            parsedList = New List(Of TimeTracking)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Exit Sub
            End If
            While (mRecordCount < gtotalRecord)
                If gCancel Then
                    Exit Sub
                End If
                ' The fetch waits while more than 10 parsed batches are queued, which keeps memory
                ' bounded when the database writes are slower than the queries.
                While mTimeTrackingParsedQueue.Count > 10
                    Threading.Thread.Sleep(100)
                End While
                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.TimeTracking, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)


                parsedList = New List(Of TimeTracking)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkTimeTrackingQueryRs(parsedList, mResponseQueue.Dequeue, False, False)
                SyncLock mTimeTrackingParsedQueue
                    mTimeTrackingParsedQueue.Enqueue(parsedList)
                End SyncLock
                ' The count grows by the page size QuickBooks reports after each batch is queued.
                ' A page that returns no records would leave the count unchanged.
                mRecordCount += Integer.Parse(gRetCount)
            End While
        Catch ex As Exception
            ' Abort raises an exception on this thread. Matching its message, or a set gCancel,
            ' ends the thread without logging an error.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, ("ErrorGetRecordsFromQb TimeTracking  Table. " & ex.Message), gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
        End Try
    End Sub
End Class
