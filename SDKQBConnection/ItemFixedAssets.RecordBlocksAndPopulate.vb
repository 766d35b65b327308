' Moves ItemFixedAsset records between QuickBooks and a database. It sends modify requests for one
' record and for its custom fields, pages records out of QuickBooks through an iterator, and fills
' the database table either in one request or in blocks. The QuickBooks exchanges here read their
' outcome back from shared globals such as gResponse, gStatusCode, gStatusMessage, gRetCount and
' gIteratorRemainingCount, so each reply must be used before the next call overwrites them.
' StartRecordAndDataBlock must run before ContinueRecordAndDataBlock, because the continuation
' reuses the iterator and running counts the start sets up. In the threaded path, GetRecordsFromQb
' runs on its own thread as a producer that parses each QuickBooks block into
' mItemFixedAssetParsedQueue, while PopulateBlockMultiThreat dequeues those blocks and writes them
' to the database.
Imports Enumerations
Imports System.Data.SqlClient
Imports System.Threading

Partial Public Class ItemFixedAssets

  

    '*************************************************************************************************************************
    'update ItemFixedAsset record in Database
    '
    '*************************************************************************************************************************

    Private Sub UpdateRecords(ByVal _tempItemFixedAsset As ItemFixedAsset, ByVal _requestID As Integer)
        Try

            ' CheckBeforeSend_ModRq returns an empty string when the record may be sent; any other
            ' text is the reason it may not, and that text is logged as an error for this ListID
            ' instead of sending.
            Dim unCheck As String = _tempItemFixedAsset.CheckBeforeSend_ModRq()
            If unCheck = "" Then
                ' The same record is resent for as long as the reply carries status code 3200,
                ' each time with the EditSequence taken from that reply; any other code ends the
                ' loop.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    Dim unRetour As String = _tempItemFixedAsset.BuildXml_ModRq()
                    If unRetour <> "" Then
                        ' A failure while building the XML leaves its text in gResponseQBError and
                        ' returns before anything is sent, so the Status properties below keep
                        ' their earlier values.
                        gResponseQBError = unRetour
                        Exit Sub
                    End If

                    BuildXmlTableFooterModRq(TableNameQB)

                    'ici la requete est complete il faut l'envoyer au serveur qb

                    gResponse = gXmlBuilder.NewSendRequest()


                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then Exit Do
                    ' On 3200 the reply is walked as a query response into a fresh list, and the
                    ' first record's EditSequence replaces the one held by _tempItemFixedAsset for
                    ' the next attempt.
                    Dim unUpdateItemFixedAssetList As List(Of ItemFixedAsset) = New List(Of ItemFixedAsset)()
                    WalkItemFixedAssetQueryRs(unUpdateItemFixedAssetList, gResponse, False, True)
                    _tempItemFixedAsset.EditSequence = unUpdateItemFixedAssetList.First.EditSequence
                Loop
                ' This is reached only after the loop exits, so the Status properties reflect the
                ' final reply, whether it succeeded or failed.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "UpdateRecords", unCheck, _tempItemFixedAsset.ListID, errorList)
            End If
        Catch ex As Exception
            ' Exceptions, including any thrown while sending or parsing the reply, are logged
            ' under this record's ListID rather than rethrown.
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempItemFixedAsset.ListID, errorList)
        End Try

    End Sub

    '*************************************************************************************************************************

    'update ItemFixedAsset customfields in QuickBooks
    '
    '*************************************************************************************************************************

    Private Function UpdateCustomFields(ByVal _sendItemFixedAsset As ItemFixedAsset, ByVal _sentItemFixedAsset As ItemFixedAsset) As Boolean
        Try
            ' unFlagError becomes True once any field's iteration finishes without an exception,
            ' even if QuickBooks reported Error severity for it; it stays False when the list is
            ' empty or every field throws.
            Dim unFlagError As Boolean = False


            ' CustomFieldsListMaker fills the shared gCustomFieldList from the fifteen custom
            ' field values, and the loop below reads that list, so this call must come first.
            CustomFieldsListMaker(_sendItemFixedAsset.CustomField1, _sendItemFixedAsset.CustomField2, _sendItemFixedAsset.CustomField3, _sendItemFixedAsset.CustomField4, _sendItemFixedAsset.CustomField5, _sendItemFixedAsset.CustomField6, _sendItemFixedAsset.CustomField7, _sendItemFixedAsset.CustomField8, _sendItemFixedAsset.CustomField9, _sendItemFixedAsset.CustomField10,
                                _sendItemFixedAsset.CustomField11, _sendItemFixedAsset.CustomField12, _sendItemFixedAsset.CustomField13, _sendItemFixedAsset.CustomField14, _sendItemFixedAsset.CustomField15)

            ' index serves as the request ID of each DataExt request and advances on both success
            ' and exception, so the IDs stay 0, 1, 2 and so on in field order.
            Dim index As Integer = 0
            For Each oneCustomField In gCustomFieldList
                Try
                    BuildXmlTableHeaderModRq("DataExt", index)
                    ' Each field gets its own modify request keyed by _sentItemFixedAsset's
                    ' ListID, and that request is sent and checked before the next field is built.
                    BuildDataExtMod(oneCustomField, TableNameQB, _sentItemFixedAsset.ListID, "", "", "", "", "")
                    BuildXmlTableFooterModRq("DataExt")

                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs("DataExt")

                    ' An Error severity is logged but does not stop the remaining fields.
                    If gStatusSeverity = "Error" Then
                        NewError(TableNameQB, "UpdateCustomFields", gStatusMessage, _sendItemFixedAsset.ListID, errorList)
                    End If

                    unFlagError = True
                    index += 1
                Catch ex As Exception
                    NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sentItemFixedAsset.ListID, errorList)
                    index += 1
                End Try

            Next

            Return unFlagError
        Catch ex As Exception
            NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sendItemFixedAsset.ListID, errorList)
            ' An exception outside the per-field handler, such as one from building the list,
            ' returns False.
            Return False
        End Try

    End Function

    '*************************************************************************************************************************
    'Starting request and process response from quickbooks with multi records and Data
    '*************************************************************************************************************************

    Public Function StartRecordAndDataBlock(ByVal MaxReturnedPerRequest As Integer, Optional ByRef errorMsg As String = "", Optional ByRef TotalRecordNumber As Integer = Nothing, Optional ByRef ReturnedRecordNumber As Integer = Nothing, Optional ByRef RemainingRecordNumber As Integer = Nothing) As Queue(Of ItemFixedAsset)
        Try
            ' Failures return an empty queue with the reason in errorMsg; a cancel also returns an
            ' empty queue but leaves errorMsg unchanged.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemFixedAsset table: Error: No QuickBooks connection was found")
                Return New Queue(Of ItemFixedAsset)
            End If

            Dim ItemFixedAssetsList As New List(Of ItemFixedAsset)
            Dim queue As New Queue(Of ItemFixedAsset)


            ' The page size is kept in gTask.AmountRecordsPerQuery, the same setting Populate
            ' compares the record count against.
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemFixedAsset)
            End If
            ' True starts a new QuickBooks iterator. The reply lands in gResponse and its counts
            ' in gRetCount and gIteratorRemainingCount, which the lines below and
            ' ContinueRecordAndDataBlock read.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemFixedAsset, True)
            ' The total is this page plus what remains: 100 returned and 250 remaining gives 350,
            ' which stays in gtotalRecord for later pages. A non-numeric count makes Integer.Parse
            ' throw, which lands in the Catch.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemFixedAsset)
            End If

            WalkItemFixedAssetQueryRs(ItemFixedAssetsList, gResponse, False, False)


            ' Records are enqueued in the order the reply was parsed, so dequeuing yields them in
            ' the order QuickBooks returned them.
            For Each oneItemFixedAsset In ItemFixedAssetsList
                queue.Enqueue(oneItemFixedAsset)
            Next
            Return queue
        Catch ex As Exception
            errorMsg = "ItemFixedAsset table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemFixedAsset table. ErrorExceptionMessage: " + ex.Message)
            Return New Queue(Of ItemFixedAsset)
        End Try
    End Function


    Public Function ContinueRecordAndDataBlock(Optional ByRef errorMsg As String = "", Optional ByRef TotalRecordNumber As Integer = Nothing, Optional ByRef ReturnedRecordNumber As Integer = Nothing, Optional ByRef RemainingRecordNumber As Integer = Nothing) As Queue(Of ItemFixedAsset)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemFixedAsset table: Error: No QuickBooks connection was found")
                Return New Queue(Of ItemFixedAsset)
            End If

            ' A remaining count of zero or less means the iterator is finished: an empty queue
            ' comes back with errorMsg set to Completed, which callers can use to stop paging.
            If Integer.Parse(gIteratorRemainingCount) <= 0 Then
                errorMsg = "Completed"
                RaiseEvent StatusEvent("Completed")
                Return New Queue(Of ItemFixedAsset)
            Else
                Dim ItemFixedAssetsList As New List(Of ItemFixedAsset)
                Dim queue As New Queue(Of ItemFixedAsset)

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return New Queue(Of ItemFixedAsset)
                End If

                ' False continues the iterator opened by StartRecordAndDataBlock, named by
                ' gIteratorID, instead of starting a new one.
                GetRecordAndDataStart(TableNameQB, qbTableName.ItemFixedAsset, False, gIteratorID)


                ' TotalRecordNumber is the figure computed at the start and is not recomputed,
                ' while mRecordCount accumulates: after two pages of 100 out of 350,
                ' ReturnedRecordNumber is 200 and RemainingRecordNumber is 150.
                TotalRecordNumber = gtotalRecord
                RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
                mRecordCount += Integer.Parse(gRetCount)
                ReturnedRecordNumber = mRecordCount

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return New Queue(Of ItemFixedAsset)
                End If

                WalkItemFixedAssetQueryRs(ItemFixedAssetsList, gResponse, False, False)

                For Each oneItemFixedAsset In ItemFixedAssetsList
                    queue.Enqueue(oneItemFixedAsset)
                Next

                Return queue
            End If

        Catch ex As Exception
            errorMsg = "ItemFixedAsset table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemFixedAsset table. ErrorExceptionMessage: " + ex.Message)
            Return New Queue(Of ItemFixedAsset)
        End Try
    End Function


    '*************************************************************************************************************************
    'Getting ItemFixedAssets name from QuickBooks
    '*************************************************************************************************************************

    Public Function GetItemFixedAssetsNameFromQB() As List(Of ItemFixedAsset)

        Dim columnList As List(Of String) = New List(Of String)

        Try

            ' The shared itemFixedAssetList is replaced here and returned on every path, so
            ' callers get an empty list on cancel or failure rather than Nothing.
            itemFixedAssetList = New List(Of ItemFixedAsset)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return itemFixedAssetList
            End If

            ' Only the count is requested first; a count of "0" skips the name query and falls
            ' through to the status message checks below.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.ItemFixedAsset)

            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Item Fixed Assets name...")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemFixedAssetList
                End If

                ' IncludeRetElement limits the reply to the Name element, so the parsed records
                ' carry only names.
                columnList.Add("Name")
                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", columnList)

                RaiseEvent StatusEvent("QuickBooks Queried: Item Fixed Assets name retrieved")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemFixedAssetList
                End If

                ' An empty reply is logged with the current status message and yields the empty
                ' list.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemFixedAsset: " + gStatusMessage, gMyName)
                    Return itemFixedAssetList
                End If

                GetAttributes(TableNameQB)

                ' Status code 0 is the only code that gets parsed; any other code drops to the
                ' checks below.
                If gStatusCode = "0" Then
                    WalkItemFixedAssetQueryRs(itemFixedAssetList, "")
                    Return itemFixedAssetList
                End If
            End If
            ' This exact message is taken as an empty or unsupported table and logged only as a
            ' warning; any other outcome that reaches here is logged as an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemFixedAsset is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName)
                Return itemFixedAssetList
            End If

            glog.LogEntry(gError, "Error GetItemFixedAssetsNameFromQB  ItemFixedAsset   Table. " + gStatusMessage, gMyName)
            Return itemFixedAssetList
        Catch ex As Exception
            glog.LogEntry(gError, "Error GetItemFixedAssetsNameFromQB ItemFixedAsset  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "Populate", ex.Message)
            Return itemFixedAssetList
        End Try

    End Function

    '*************************************************************************************************************************
    'Start populating ItemFixedAsset with bulk record and Data
    '*************************************************************************************************************************

    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating ItemFixedAsset Table.", gMyName)
            RaiseEvent StatusEvent("Populating ItemFixedAsset Table.")

            ' gRecordSent and itemFixedAssetList are reset so that progress and records from an
            ' earlier run do not carry over.
            gRecordSent = 0

            itemFixedAssetList = New List(Of ItemFixedAsset)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordCount(TableNameQB, qbTableName.ItemFixedAsset)

            If gRetCount <> "0" Then
                ' Larger sets go to a block path. With AmountRecordsPerQuery at 500, 1200 records
                ' go to PopulateBlockMultiThreat or PopulateBlock depending on
                ' gPopulateMultiThreading, while 300 records, or a count that does not parse,
                ' continue to the single request below. gtotalRecord keeps the parsed count for
                ' the block paths.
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

                ' This path fetches the whole table in one request.
                SendRequestToQB(TableNameQB, qbTableName.ItemFixedAsset)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemFixedAsset: " + gStatusMessage, gMyName)
                    Return False
                End If
                GetAttributes(TableNameQB)

                ' Only status 0 writes to the database; any other status, like a count of 0, ends
                ' at the message checks and returns False.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    WalkItemFixedAssetQueryRs(itemFixedAssetList, "")

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating ItemFixedAsset Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    AppendStartQuery(TableNameDB)

                    'reinitialize the table
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        ' With del, the table is either recreated or emptied before the records
                        ' are written; any other gAppendData value keeps the existing rows and
                        ' appends.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB)
                    End If



                    ' gtotalRecord and gRecordSent are reset to the parsed list, so the totals
                    ' refer to the records actually received before SendResponseToDatabase runs.
                    gtotalRecord = itemFixedAssetList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(itemFixedAssetList)

                    ' A cancel during the write returns without AppendEndQuery, which leaves the
                    ' load unfinished.
                    If gCancel Then Return False
                    AppendEndQuery(TableNameDB)

                    Return True
                End If
            End If

            ' An empty table with this message returns False just as a failure does, but it is
            ' logged only as a warning.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemFixedAsset is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName)

                Return False
            End If

            glog.LogEntry(gError, "Error Populating  ItemFixedAsset   Table. " + gStatusMessage, gMyName)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating ItemFixedAsset  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "Populate", ex.Message)
            Return False
        End Try
    End Function

    '*************************************************************************************************************************
    'Start populating ItemFixedAsset with bulk record and Data
    '*************************************************************************************************************************

    Private Function PopulateBlockMultiThreat()

        Dim ID As String = ""
        Dim unTotalRecord As Integer
        Dim MultiThread As Thread = Nothing
        ' unTotalRecord is a local countdown of the count Populate stored; the reader thread later
        ' overwrites gtotalRecord with its own total, so the two can differ.
        unTotalRecord = gtotalRecord

        Try

            ' The queues and counter are reset before the reader starts, because both threads
            ' share them.
            mResponseQueue = New Queue(Of String)
            mItemFixedAssetParsedQueue = New Queue(Of List(Of ItemFixedAsset))
            mRecordCount = 0
            itemFixedAssetList = New List(Of ItemFixedAsset)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' GetRecordsFromQb is the producer on this new thread; this method is the consumer and
            ' the only one here that writes to the database.
            MultiThread = New Thread(AddressOf GetRecordsFromQb)

            MultiThread.Start()
            ' The table is cleared only once the reader has parsed its first block.
            If Not FirstBlockParsed(MultiThread, Function() mItemFixedAssetParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If


            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ItemFixedAsset Table. NO database connection.", gMyName)
                ' The reader is aborted when the database cannot be opened, so it stops querying
                ' QuickBooks for a load that will not be written.
                MultiThread.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB)
            End If


            AppendStartQuery(TableNameDB)

            Do

                If gCancel Then
                    MultiThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty queue means the reader has not produced the next block yet, so the loop
                ' checks again without counting anything. Once the reader has ended with nothing
                ' left to write, the loop ends; a reader that stopped before reading every record
                ' ends the load without the end query.
                If mItemFixedAssetParsedQueue.Count = 0 Then
                    If Not MultiThread.IsAlive AndAlso mItemFixedAssetParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Error Populating ItemFixedAsset Table. QuickBooks reading stopped before all records were received.", gMyName)
                        Return False
                    End If
                    Thread.Sleep(100)
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    MultiThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The countdown assumes each block holds AmountRecordsPerQuery records: with 1200
                ' records and 500 per query it goes 700, 200, -300, so three blocks are written
                ' before the loop ends.
                unTotalRecord -= gTask.AmountRecordsPerQuery

                ' Dequeue and the reader's Enqueue both lock the queue object, so the two threads
                ' do not change it at the same time.
                SyncLock mItemFixedAssetParsedQueue
                    itemFixedAssetList = mItemFixedAssetParsedQueue.Dequeue()
                End SyncLock
                SendResponseToDatabase(itemFixedAssetList)

                itemFixedAssetList = New List(Of ItemFixedAsset)
            Loop While unTotalRecord > 0

            If gCancel Then Return False
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            ' An abort raises a thread-abort exception in the reader, whose handler exits on it
            ' without logging.
            If MultiThread IsNot Nothing Then MultiThread.Abort()
            glog.LogEntry(gError, "Populate Block MultiThreat ItemFixedAsset  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            TraceErrorSave(TableNameQB)
            Return False
        End Try


    End Function

    '*************************************************************************************************************************
    'Getting the XML response from QuickBooks with multi records and Data using a thread
    '*************************************************************************************************************************

    Private Sub GetRecordsFromQb()
        Dim tempItemFixedAsset As New List(Of ItemFixedAsset)

        Try
            ' The reader opens its own iterator; an empty first reply ends the thread with nothing
            ' queued.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemFixedAsset, True)
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemFixedAsset  Table. " & gStatusMessage, gMyName)
                Exit Sub
            End If

            ' Each reply passes through mResponseQueue and is taken straight back out for tracing
            ' and parsing, so within this thread that queue holds at most one reply at a time.
            mResponseQueue.Enqueue(gResponse)
            ' These totals replace the ones set before the thread started;
            ' PopulateBlockMultiThreat compares mRecordCount with this gtotalRecord once the
            ' thread has ended.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)

            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkItemFixedAssetQueryRs(tempItemFixedAsset, mResponseQueue.Dequeue, False, False)
            SyncLock mItemFixedAssetParsedQueue
                mItemFixedAssetParsedQueue.Enqueue(tempItemFixedAsset)
            End SyncLock
            tempItemFixedAsset = New List(Of ItemFixedAsset)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then Exit Sub

            ' Paging continues until the received count reaches the total: with 1200 records in
            ' pages of 500, mRecordCount goes 500, 1000, 1200.
            While mRecordCount < gtotalRecord

                If gCancel Then Exit Sub
                'Wait with somme records left
                While mItemFixedAssetParsedQueue.Count > 10
                    ' The reader sleeps while more than 10 parsed blocks are waiting, which keeps
                    ' it from running far ahead of the database writer.
                    Thread.Sleep(100)
                End While

                GetRecordAndDataStart(TableNameQB, qbTableName.ItemFixedAsset, False, gIteratorID)

                mResponseQueue.Enqueue(gResponse)
                tempItemFixedAsset = New List(Of ItemFixedAsset)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemFixedAssetQueryRs(tempItemFixedAsset, mResponseQueue.Dequeue, False, False)
                SyncLock mItemFixedAssetParsedQueue
                    mItemFixedAssetParsedQueue.Enqueue(tempItemFixedAsset)
                End SyncLock

                ' The count rises only after the block is queued, and only when the continuation
                ' finished without throwing.
                mRecordCount += Integer.Parse(gRetCount)
            End While

        Catch ex As Exception
            ' An abort from PopulateBlockMultiThreat or a cancel ends the thread quietly. Other
            ' exceptions are logged and recorded, and if records are still missing, the consumer
            ' then ends the load with an error.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then Exit Sub
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemFixedAsset  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try

    End Sub

End Class
