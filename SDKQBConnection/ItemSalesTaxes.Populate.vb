#Region "Imports"

Imports System.Xml

Imports SDKQBConnection.Enumerations

#End Region

Partial Public Class ItemSalesTaxes
#Region "Constructors and destructors"

#End Region

#Region "Public methods"

#End Region

#Region "Private methods"
    ''' <summary>
    ''' Query ItemSalesTax to findout their name
    ''' </summary>
    ''' <returns>List of itemSalesTax.</returns>
    Public Function GetItemSalesTaxesNameFromQB() As List(Of ItemSalesTax)

        Dim listFromTag As New List(Of String)
        Try
            ' Every exit, including cancellation and errors, returns this list, so callers get an
            ' empty list and never Nothing.
            itemSalesTaxList = New List(Of ItemSalesTax)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return itemSalesTaxList
            End If

            'We get the total amount of records that we need to retrieve
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.ItemSalesTax)
            ' gRetCount is compared as text, and only a non-"0" count issues the name query.
            If Not gRetCount = "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Item Sales Taxes name...")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemSalesTaxList
                End If

                'check http://developer.intuit.com/v2/blogposting.aspx?postid=19b6ab92-acab-4f5e-8c82-46bdbc3caa6a
                'to see the recommendation of retrieving only the reference
                listFromTag.Add("Name")

                ' IncludeRetElement with "Name" limits each returned record to its Name, so the
                ' list holds names only.
                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", listFromTag)

                RaiseEvent StatusEvent("QuickBooks Queried: Item Sales Taxes name retrieved")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemSalesTaxList
                End If

                ' An empty response means the request failed, and gStatusMessage holds the reason.
                If gResponse = "" Then
                    glog.LogEntry(gError, $"ItemSalesTax: {gStatusMessage}", gMyName, False)
                    Return itemSalesTaxList
                End If

                'There are records to process
                'Read the attributes from the response
                GetAttributes(TableNameQB)
                ' Only status code "0" is parsed. Any other code falls through to the message
                ' check below.
                If gStatusCode = "0" Then
                    'Process each record in the response
                    WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)
                    Return itemSalesTaxList
                End If
            End If

            ' This is reached when the count is "0" or the status code is not "0". This exact
            ' message separates an empty or unsupported list from a real error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemSalesTax is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return itemSalesTaxList
            End If

            glog.LogEntry(gError, "Error GetItemSalesTaxesNameFromQB  ItemSalesTax   Table. " & gStatusMessage, gMyName, False)
            Return itemSalesTaxList
        Catch ex As Exception
            glog.LogEntry(gError, "Error GetItemSalesTaxesNameFromQB ItemSalesTax  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error GetItemSalesTaxesNameFromQB ", ex.Message, "", Nothing)
            Return itemSalesTaxList
        End Try
    End Function
    ''' <summary>
    ''' The function get all the information from ItemSalesTax on QB and send them to the database configured on the Settings DB table.
    ''' </summary>
    ''' <returns>True on success, otherwise it returns False.</returns>
    Public Function Populate() As Boolean

        Try
            glog.LogEntry(gInfo, "Populating ItemSalesTax Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ItemSalesTax Table.")

            gRecordSent = 0

            'rebiuld Logeic: to reduce excessive Ram Consumption
            'We will be creating object as we Parse the Xml
            itemSalesTaxList = New List(Of ItemSalesTax)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'We get the total amount of records that we need to retrieve
            GetRecordCount(TableNameQB, qbTableName.ItemSalesTax)
            If Not gRetCount = "0" Then
                ' Only more than AmountRecordsPerQuery records go to a block path. For example,
                ' with 500 per query, 1200 records use blocks and 500 use the single request
                ' below. A count that fails to parse also falls through to the single request.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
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

                SendRequestToQB(TableNameQB, qbTableName.ItemSalesTax)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, $"ItemSalesTax: {gStatusMessage}", gMyName, False)
                    Return False
                End If
                'There are records to process
                'Read the attributes from the response
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    'Process each record in the response
                    WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If


                    ' The connection is checked before a "del" run recreates or empties the
                    ' table, so a failure leaves the table as it was.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating ItemSalesTax Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    AppendStartQuery(TableNameDB)

                    'Before inserting the records, check if the table has to be deleted first
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        'When the option to delete and to create from scratch are both checked
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, (TableNameDB), gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        'Only the option to delete is checked, So we will delete all the records
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' gtotalRecord now holds the parsed count, replacing the count QuickBooks
                    ' reported.
                    gtotalRecord = itemSalesTaxList.Count
                    gRecordSent = 0

                    'Send all the records to the database
                    SendResponseToDatabase(itemSalesTaxList)
                    If gCancel Then
                        Return False
                    End If

                    AppendEndQuery(TableNameDB)

                    Return True
                End If
            End If

            ' This is reached when the count is "0" or the status code is not "0". An empty or
            ' unsupported list also returns False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemSalesTax is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            End If

            glog.LogEntry(gError, "Error Populating  ItemSalesTax   Table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating ItemSalesTax  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The function get all the information from ItemSalesTax on QB and send them to the database configured on the Settings DB table.
    ''' </summary>
    ''' <returns>True on success, otherwise it returns False.</returns>
    Private Function PopulateBlockMultiThreat()
        Dim responseStr As String = ""
        ' recordCountFromQB starts at the count QuickBooks reported and drops by
        ' AmountRecordsPerQuery for each batch taken, as if every batch were full. With 1200
        ' records and 500 per query it goes 700, 200, -300, so the loop ends after three batches.
        Dim recordCountFromQB As Integer = gtotalRecord
        Dim GetRecordsFromQbThread As Threading.Thread = Nothing
        Try

            mResponseQueue = New Queue(Of String)
            mItemSalesTaxParsedQueue = New Queue(Of List(Of ItemSalesTax))
            mRecordCount = 0
            itemSalesTaxList = New List(Of ItemSalesTax)


            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            'Start The Thread
            GetRecordsFromQbThread = New Threading.Thread(AddressOf GetRecordsFromQb)
            ' The reader starts before the connection is opened, so fetching overlaps the database
            ' preparation.
            GetRecordsFromQbThread.Start()


            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ItemSalesTax Table. NO database connection.", gMyName, False)
                GetRecordsFromQbThread.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is cleared only once the reader has parsed its first batch.
            If Not FirstBlockParsed(GetRecordsFromQbThread, Function() mItemSalesTaxParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            'Before inserting the records, check if the table has to be deleted first
            If gAppendData = "del" And gCreateTablesFromScratch Then
                'When the option to delete and to create from scratch are both checked
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, (TableNameDB), gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                'Only the option to delete is checked, So we will delete all the records
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' In this path AppendStartQuery comes after the table is prepared and the connection
            ' opened.
            AppendStartQuery(TableNameDB)

            ' This loop ends when that count reaches zero or below, on cancel, or once the reader
            ' thread has ended with nothing left to write; a reader that failed before reading
            ' every record ends the load without the end query. When the queue is empty it waits
            ' briefly and goes back to the cancel check.
            Do

                If gCancel Then
                    ' The reader thread is aborted so it stops issuing iterator requests once the
                    ' consumer gives up.
                    GetRecordsFromQbThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' At most one parsed batch is sent per pass.
                If Not mItemSalesTaxParsedQueue.Count = 0 Then
                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        GetRecordsFromQbThread.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    recordCountFromQB = recordCountFromQB - gTask.AmountRecordsPerQuery
                    SyncLock mItemSalesTaxParsedQueue
                        itemSalesTaxList = mItemSalesTaxParsedQueue.Dequeue
                    End SyncLock

                    SendResponseToDatabase(itemSalesTaxList)

                    ' A new list is used so the batch just sent is not reused.
                    itemSalesTaxList = New List(Of ItemSalesTax)
                Else
                    If Not GetRecordsFromQbThread.IsAlive AndAlso mItemSalesTaxParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat ItemSalesTax  Table. Reader stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    Threading.Thread.Sleep(10)
                End If

            Loop While (recordCountFromQB > 0)

            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            If GetRecordsFromQbThread IsNot Nothing Then GetRecordsFromQbThread.Abort()
            glog.LogEntry(gError, "Populate Block MultiThreat ItemSalesTax  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' This runs on the background thread started by PopulateBlockMultiThreat. The first request
    ''' opens the iterator, and later ones continue it with gIteratorID. Each parsed batch is handed
    ''' to the consumer through mItemSalesTaxParsedQueue.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim listDs As New List(Of ItemSalesTax)

        Try
            'We will get the total amount of item sales taxes on QB into the database 
            'Starting from the last iteration
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTax, True, "")
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemSalesTax  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            ' Each response is queued and then peeked and dequeued at once for tracing and
            ' parsing.
            mResponseQueue.Enqueue(gResponse)
            ' The total is the records in this response plus those left in the iterator. For
            ' example, 500 returned and 700 remaining gives 1200. It is taken from the first
            ' response only.
            gtotalRecord = Int32.Parse(gRetCount) + Int32.Parse(gIteratorRemainingCount)
            'We will control how many records did we got on the thread
            mRecordCount = Int32.Parse(gRetCount)

            'We will be getting the bathes records to parse on a queue and save them on a another here 
            'This way we wont go at RAM crazy 
            TracePopulateSave(TableNameQB, mResponseQueue.Peek())
            WalkItemSalesTaxQueryRs(listDs, mResponseQueue.Dequeue(), False, False)
            SyncLock mItemSalesTaxParsedQueue
                mItemSalesTaxParsedQueue.Enqueue(listDs)
            End SyncLock
            ' A new list is used so the batch already queued for the consumer is not changed.
            listDs = New List(Of ItemSalesTax)


            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                Exit Sub
            End If

            ' Each pass adds that response's gRetCount until the received count reaches the
            ' first-response total.
            While mRecordCount < gtotalRecord

                If gCancel Then
                    Exit Sub
                End If

                ' This waits while more than 10 parsed batches are queued.
                While mItemSalesTaxParsedQueue.Count > 10
                    Threading.Thread.Sleep(100)
                End While

                'Continue the iterator  for the the remainig records
                GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTax, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                listDs = New List(Of ItemSalesTax)

                TracePopulateSave(TableNameQB, mResponseQueue.Peek())
                WalkItemSalesTaxQueryRs(listDs, mResponseQueue.Dequeue(), False, False)
                SyncLock mItemSalesTaxParsedQueue
                    mItemSalesTaxParsedQueue.Enqueue(listDs)
                End SyncLock
                mRecordCount += Int32.Parse(gRetCount)

            End While
        Catch ex As Exception
            ' Thread.Abort from the cancel path surfaces here as an exception, recognised by its
            ' message text. It and any cancellation exit without logging. The abort exception is
            ' raised again when the Catch block ends, so the thread still terminates.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemSalesTax  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
            Exit Sub
        End Try
    End Sub
    Private Function PopulateBlock() As Boolean

        Try

            gRecordSent = 0
            mRecordCount = 0
            itemSalesTaxList = New List(Of ItemSalesTax)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'We will get the total amount of item sales taxes on QB into the database 
            'Starting from the last iteration
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTax, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If Not FirstReplyIsGood(TableNameQB) Then Return False

            'Process each record in the response
            'We will be getting the bathes records until we finish with the records that QB has
            'We will create the data reader before the while loop in order to improve performance
            'We are not longer depending of the a size, because i might be possible that the size
            'could change due to a event at the exact time of retrieving the records
            WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)

            RaiseEvent StatusEvent("Sending records to database")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ItemSalesTax Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            'Before inserting the records, check if the table has to be deleted first
            If gAppendData = "del" And gCreateTablesFromScratch Then
                'When the option to delete and to create from scratch are both checked
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, (TableNameDB), gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                'Only the option to delete is checked, So we will delete all the records
                DeleteRecordFromDB(TableNameDB, True)
            End If

            AppendStartQuery(TableNameDB)

            'Send all the records to the database
            SendResponseToDatabase(itemSalesTaxList)

            ' Both counts come from the first iterator response, and gtotalRecord stays fixed for
            ' the loop below.
            gtotalRecord = Int32.Parse(gRetCount) + Int32.Parse(gIteratorRemainingCount)
            mRecordCount += Int32.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString())

            ' The loop ends when the received count reaches the total, not after a fixed number of
            ' requests.
            While mRecordCount < gtotalRecord

                itemSalesTaxList = New List(Of ItemSalesTax)

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Continue the iterator  for the the remainig records
                GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTax, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The batch is counted from gRetCount before it is parsed.
                mRecordCount += Int32.Parse(gRetCount)

                WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Send all the records to the database
                SendResponseToDatabase(itemSalesTaxList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString())
            End While

            ' AppendEndQuery runs only after every batch is sent. Cancellation and errors return
            ' before it.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemSalesTax  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' We will check if there is any changes based on the Time Modified on the QB if it is, we will update the DB with newer information, In case of changes on Name, it will update the records based on the ListID (For Items) or based on the Name+ParentRef.FullName (for accounts)
    ''' We don't check for delete because we can not Delete records based on deleted records from QB if the record is bind with a transaction, it would not be deleted by QB
    ''' </summary>
    ''' <returns></returns>
    Public Function RefreshFromQB() As Boolean
        Try

            glog.LogEntry(gInfo, "Refreshing ItemSalesTax Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ItemSalesTax Table.")

            gRecordSent = 0

            itemSalesTaxList = New List(Of ItemSalesTax)

            'rebiuld Logeic: to reduce excessive Ram Consumption
            'We will be creating object as we Parse the Xml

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
            'We get the total ModifiedRecords that we need to retrieve
            'We get the ShallowDelete Records from QB
            HandlesDeletedListFromQB()

            ' Deletions are applied before the changed records are fetched.
            ' HandlesDeletedListFromQB logs and swallows its own errors, so the refresh carries on
            ' regardless.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.ItemSalesTax)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, $"ItemSalesTax: {gStatusMessage}", gMyName, False)
                Return False
            End If

            'There are records to process
            'Read the attributes from the response
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                'Process each record in the response
                WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = itemSalesTaxList.Count
                gRecordSent = 0

                'Send all the records to the database
                mRefreshing = True
                SendResponseToDatabase(itemSalesTaxList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If

                ' A refresh writes only the changed records. There is no table clear and no
                ' AppendStartQuery or AppendEndQuery pair.
                Return True
            End If

            ' "No matching object" here means nothing changed since the last run. It is logged as
            ' info, but the result is still False, the same as a failure.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "ItemSalesTax table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If

            ' This is the same message carrying a table prefix, also treated as "nothing changed".
            If gStatusMessage = "ItemSalesTax table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If

            glog.LogEntry(gError, "Error Refreshing ItemSalesTax table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemSalesTax table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' We will send a Delete Query to QB in order to retrieve all the ListID that have been deleted on ItemSalesTax Table
    ''' if we find any we will delete the child if any and then the record from the DB
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.ItemSalesTax)
            GetAttributesListDeleted()

            ' Deleted records are processed only when the list-deleted query succeeded.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                Dim result As Boolean = False

                ' For each deleted ListID, its child rows in "items" are removed before the
                ' itemsalestax row.
                For Each ListDeleted As ListDeletedRet In gListDeletedRetList
                    'Delete from Child table if any
                    DeleteChildRecordFromDB("items", ListDeleted.ListID)
                    DeleteListRecordFromDB(TableNameDB, ListDeleted.ListID, result)
                    If result Then
                        ' Only deletions that removed a row are logged.
                        glog.LogEntry(gInfo, ListDeleted.PrintData, "ListDeleted", False)
                    End If

                Next ListDeleted
            End If

        Catch ex As Exception
            ' Errors are logged and not rethrown, so RefreshFromQB continues with the changed
            ' records.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemSalesTax table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
            Exit Sub
        End Try
    End Sub

#End Region
End Class
