' Loads QuickBooks item sales tax groups and writes them to the database table. Small tables go in
' one request; when the record count exceeds the per-query amount, they go in iterator blocks.
' Populate asks for the count first and picks the path. The block paths start an iterator with
' GetRecordAndDataStart and resume it by gIteratorID until the running count mRecordCount reaches
' gtotalRecord. The multithreaded path passes parsed blocks from a reader thread to the writer
' through mItemSalesTaxGroupParsedQueue, locking each enqueue and dequeue. All paths share
' module-level state such as gResponse, gRetCount, gStatusCode and gCancel, so each parse must
' follow the request that filled gResponse.
Imports System.Threading
Imports Enumerations

Partial Public Class ItemSalesTaxGroups


   ''' <summary>
   ''' Fetches the next block of an iterator opened elsewhere, resumed by gIteratorID, and returns
   ''' its records as a queue. An empty queue means not connected, cancelled, finished or failed,
   ''' and only errorMsg and the events tell these apart. ReturnedRecordNumber is the running total
   ''' in mRecordCount, not this block's size: if mRecordCount held 200 and this block returns 100,
   ''' it reports 300.
   ''' </summary>
   Public Function ContinueRecordAndDataBlock _
                 (Optional ByRef errorMsg As String = "",
                   Optional ByRef TotalRecordNumber As Integer = 0,
                  Optional ByRef ReturnedRecordNumber As Integer = 0,
                 Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of ItemSalesTaxGroup)
      Try
         If gConnected = False Then
            errorMsg = "No QuickBooks connection was found"
            RaiseEvent ErrorEvent("ItemSalesTaxGroup table: Error: No QuickBooks connection was found")
            Return New Queue(Of ItemSalesTaxGroup)
         End If

         ' Integer.Parse throws on an empty or non-numeric remaining count, which lands in the
         ' Catch and returns an empty queue with the message. A remaining count of zero means the
         ' iterator is exhausted, so no request is sent.
         If Integer.Parse(gIteratorRemainingCount) <= 0 Then
            errorMsg = "Completed"
            RaiseEvent StatusEvent("Completed")
            Return New Queue(Of ItemSalesTaxGroup)
         End If
         Dim ParsedList As New List(Of ItemSalesTaxGroup)
         Dim ResponseQueue As New Queue(Of ItemSalesTaxGroup)

         RaiseEvent StatusEvent("Querying QuickBooks")
         If gCancel Then
            RaiseEvent CancelEvent()
            Return New Queue(Of ItemSalesTaxGroup)
         End If
         ' False continues rather than starts the iterator. The call refreshes gResponse,
         ' gRetCount and gIteratorRemainingCount, which the following lines read.
         GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTaxGroup, False, gIteratorID)
         TotalRecordNumber = gtotalRecord
         RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
         mRecordCount += Integer.Parse(gRetCount)
         ReturnedRecordNumber = mRecordCount
         If gCancel Then
            RaiseEvent CancelEvent()
            Return New Queue(Of ItemSalesTaxGroup)
         End If
         ' Parses the reply just stored in gResponse; the list is then copied into the queue in
         ' the same order.
         WalkItemSalesTaxGroupQueryRs(ParsedList, gResponse, False, False)
         For Each item In ParsedList
            ResponseQueue.Enqueue(item)
         Next item
         Return ResponseQueue
      Catch ex As Exception
         errorMsg = "ItemSalesTaxGroup table. " & "ErrorExceptionMessage: " & ex.Message
         RaiseEvent ErrorEvent("ItemSalesTaxGroup table. " & "ErrorExceptionMessage: " & ex.Message)
         Return New Queue(Of ItemSalesTaxGroup)
      End Try
   End Function
   ''' <summary>
   ''' Reads only the Name element of each group. The result is also kept in itemSalesTaxGroupList,
   ''' which is replaced at the start of each call. Every failure path returns that list, empty or
   ''' partly filled, instead of throwing.
   ''' </summary>
   Public Function GetItemSalesTaxGroupsNameFromQB() As List(Of ItemSalesTaxGroup)

      Dim MyField As New List(Of String)
      Try
         itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)


         RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
         If gCancel Then
            RaiseEvent CancelEvent()
            Return itemSalesTaxGroupList
         End If

         ' Sets gRetCount; a count of "0" skips the request and falls through to the
         ' status-message checks below.
         GetRecordCountFullPopulateTables(TableNameQB, qbTableName.ItemSalesTaxGroup)
         If gRetCount <> "0" Then

            RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Item Sales Tax Groups name...")
            If gCancel Then
               RaiseEvent CancelEvent()
               Return itemSalesTaxGroupList
            End If

            MyField.Add("Name")
            ' IncludeRetElement with the single field limits each returned record to its name.
            SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", MyField)
            RaiseEvent StatusEvent("QuickBooks Queried: Item Sales Tax Groups name retrieved")
            If gCancel Then
               RaiseEvent CancelEvent()
               Return itemSalesTaxGroupList
            End If

            ' An empty reply means the request failed, and gStatusMessage holds the reason.
            If gResponse = "" Then
               glog.LogEntry(gError, "ItemSalesTaxGroup: " & gStatusMessage, gMyName, False)
               Return itemSalesTaxGroupList
            End If

            ' Only status code "0" is parsed; any other code goes on to the message checks below.
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
               WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)
               Return itemSalesTaxGroupList
            End If
         End If

         ' This exact QuickBooks message is logged as a warning rather than an error, since it may
         ' only mean the table has no rows.
         If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

            glog.LogEntry(gWarning, "ItemSalesTaxGroup is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)


            Return itemSalesTaxGroupList
         End If

         glog.LogEntry(gError, "Error GetItemSalesTaxGroupsNameFromQB" & " " & " ItemSalesTaxGroup " & "  Table. " & gStatusMessage, gMyName, False)


         Return itemSalesTaxGroupList
      Catch ex As Exception

         glog.LogEntry(gError, "Error GetItemSalesTaxGroupsNameFromQB " & "ItemSalesTaxGroup " & " Table. " & ex.Message, gMyName, False)


         NewError(TableNameQB, "Error GetItemSalesTaxGroupsNameFromQB ", ex.Message, "", Nothing)
         Return itemSalesTaxGroupList
      End Try
   End Function
   ''' <summary>
   ''' Returns True only when records were written and the end query was sent. An empty table, a
   ''' cancel, a failed reply or an exception all return False. It counts records first, so small
   ''' tables go out in one request while larger ones are handed to a block path.
   ''' </summary>
   Public Function Populate() As Boolean
      Try

         glog.LogEntry(gInfo, "Populating " & "ItemSalesTaxGroup" & " Table.", gMyName, False)
         RaiseEvent StatusEvent("Populating " & "ItemSalesTaxGroup" & " Table.")
         gRecordSent = 0
         itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)


         RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
         If gCancel Then
            RaiseEvent CancelEvent()
            Return False
         End If
         GetRecordCount(TableNameQB, qbTableName.ItemSalesTaxGroup)
         If gRetCount <> "0" Then

            ' Example: with AmountRecordsPerQuery 500, a count of 1200 goes to a block path and a
            ' count of 300 stays here. A count that does not parse also stays on the
            ' single-request path.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
               If gtotalRecord > gTask.AmountRecordsPerQuery Then
                  If gPopulateMultiThreading Then
                     Return PopulateBlockMultiThreat()
                  End If
                  Return PopulateBlock()
               End If
            End If


            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
               RaiseEvent CancelEvent()
               Return False
            End If
            SendRequestToQB(TableNameQB, qbTableName.ItemSalesTaxGroup)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
               RaiseEvent CancelEvent()
               Return False
            End If

            If gResponse = "" Then
               glog.LogEntry(gError, "ItemSalesTaxGroup: " & gStatusMessage, gMyName, False)
               Return False
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
               TracePopulateSave(TableNameQB, "")
               WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)
               RaiseEvent StatusEvent("Sending records to database")
               If gCancel Then
                  RaiseEvent CancelEvent()
                  Return False
               End If
               If OpenDatabaseConnection() = False Then
                  glog.LogEntry(gError, "Error Populating " & "ItemSalesTaxGroup" & " Table. NO database connection.", gMyName, False)
                  RaiseEvent CancelEvent()
                  Return False
               End If
               AppendStartQuery(TableNameDB)
               ' With "del", the table is either recreated or emptied before the rows are written;
               ' any other value appends to the existing rows.
               If gAppendData = "del" And gCreateTablesFromScratch Then
                  gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
               ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                  DeleteRecordFromDB(TableNameDB, True)
               End If
               ' gtotalRecord is set from the parsed list just before the write, replacing the
               ' count read earlier, and gRecordSent starts again at zero.
               gtotalRecord = itemSalesTaxGroupList.Count
               gRecordSent = 0
               SendResponseToDatabase(itemSalesTaxGroupList)

               ' A cancel during the write returns False without sending AppendEndQuery.
               If gCancel Then Return False
               AppendEndQuery(TableNameDB)
               Return True
            End If
         End If

         If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

            glog.LogEntry(gWarning, "ItemSalesTaxGroup is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)

            Return False
         End If

         glog.LogEntry(gError, "Error Populating" & " " & " ItemSalesTaxGroup " & "  Table. " & gStatusMessage, gMyName, False)


         Return False
      Catch ex As Exception

         glog.LogEntry(gError, "Error Populating " & "ItemSalesTaxGroup " & " Table. " & ex.Message, gMyName, False)


         NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
         Return False
      End Try
   End Function
   ''' <summary>
   ''' Reads and writes at once: GetRecordsFromQb runs on a second thread and fills
   ''' mItemSalesTaxGroupParsedQueue with parsed blocks, while this thread dequeues and writes them.
   ''' Returns False on cancel, a missing connection, a reader that stops early or an exception,
   ''' aborting the reader on most of these paths.
   ''' </summary>
   Private Function PopulateBlockMultiThreat()

      Dim XMLFileName As String = ""
      ' Local countdown of records still expected, started from the count Populate stored; each
      ' written block subtracts one full block size.
      Dim _gtotalRecord As Integer = gtotalRecord
      Dim GetRecordsFromQbThread As Thread = Nothing
      Try
         ' The queues and mRecordCount are reset before the thread starts, since the reader fills
         ' them and this loop reads them.
         mResponseQueue = New Queue(Of String)
         mItemSalesTaxGroupParsedQueue = New Queue(Of List(Of ItemSalesTaxGroup))
         mRecordCount = 0
         itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)
         RaiseEvent StatusEvent("Querying QuickBooks")
         If gCancel Then
            RaiseEvent CancelEvent()
            Return False
         End If
         GetRecordsFromQbThread = New Thread(AddressOf GetRecordsFromQb)
         GetRecordsFromQbThread.Start()
         ' The table is cleared only once the reader has parsed its first block.
         If Not FirstBlockParsed(GetRecordsFromQbThread, Function() mItemSalesTaxGroupParsedQueue.Count, TableNameQB) Then
             If gCancel Then RaiseEvent CancelEvent()
             Return False
         End If

         If OpenDatabaseConnection() = False Then
            glog.LogEntry(gError, "Error Populating " & "ItemSalesTaxGroup" & " Table. NO database connection.", gMyName, False)
            GetRecordsFromQbThread.Abort()
            RaiseEvent CancelEvent()
            Return False
         End If
         If gAppendData = "del" And gCreateTablesFromScratch Then
            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
         ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
            DeleteRecordFromDB(TableNameDB, True)
         End If
         AppendStartQuery(TableNameDB)
         Do While 1 > 0
            If gCancel Then
               GetRecordsFromQbThread.Abort()
               RaiseEvent CancelEvent()
               Return False
            End If
            ' No parsed block is ready yet, so the loop checks again until the fetch thread
            ' enqueues one or ends. Once it has ended with nothing left to write, the loop ends;
            ' a fetch that failed before reading every record ends the load without the end query.
            If mItemSalesTaxGroupParsedQueue.Count = 0 Then
               If Not GetRecordsFromQbThread.IsAlive AndAlso mItemSalesTaxGroupParsedQueue.Count = 0 Then
                  ' A reader that ended with mRecordCount at or past gtotalRecord finished
                  ' normally, so the loop stops; otherwise it stopped early and the load fails.
                  If mRecordCount >= gtotalRecord Then Exit Do
                  glog.LogEntry(gError, "Populate Block MultiThreat ItemSalesTaxGroup  Table. Reader stopped before all records were read.", gMyName, False)
                  Return False
               End If
               Thread.Sleep(100)
               Continue Do
            End If
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
               GetRecordsFromQbThread.Abort()
               RaiseEvent CancelEvent()
               Return False
            End If
            ' Example: 2500 records in blocks of 1000 leave 1500, then 500, then -500, so the loop
            ' ends after the third block even if the reader is still alive.
            _gtotalRecord = _gtotalRecord - gTask.AmountRecordsPerQuery
            SyncLock mItemSalesTaxGroupParsedQueue
                ' Dequeues under the same lock the reader takes when enqueuing.
                itemSalesTaxGroupList = mItemSalesTaxGroupParsedQueue.Dequeue
            End SyncLock
            SendResponseToDatabase(itemSalesTaxGroupList)
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

            If _gtotalRecord <= 0 Then ' means records are done.
               Exit Do
            End If

         Loop
         If gCancel Then Return False
         AppendEndQuery(TableNameDB)
         Return True

      Catch ex As Exception
         glog.LogEntry(gError, "Populate Block MultiThreat " & "ItemSalesTaxGroup " & " Table. " & ex.Message, gMyName, False)

         NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
         TraceErrorSave(TableNameQB, "")
         If GetRecordsFromQbThread IsNot Nothing Then GetRecordsFromQbThread.Abort()
         Return False
      End Try
   End Function
   ''' <summary>
   ''' Reader thread body: starts the iterator, then continues it until mRecordCount reaches
   ''' gtotalRecord, parsing each reply and enqueueing the list for the writer. It ends quietly on
   ''' cancel or abort. Other exceptions are logged, and the writer then sees the thread end with
   ''' records missing.
   ''' </summary>
   Private Sub GetRecordsFromQb()

      Dim ParsedList As New List(Of ItemSalesTaxGroup)
      Try
         GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTaxGroup, True, "")
         If gResponse = "" Then
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemSalesTaxGroup  Table. " & gStatusMessage, gMyName)
            Exit Sub
         End If
         ' Each reply passes through mResponseQueue and is dequeued straight away, so this thread
         ' never leaves more than one reply in it.
         mResponseQueue.Enqueue(gResponse)
         ' The total is the first block plus what the iterator still holds: 1000 returned with
         ' 1500 remaining gives 2500. This replaces the count Populate read, and the writer tests
         ' against it.
         gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
         mRecordCount = CInt(gRetCount)
         TracePopulateSave(TableNameQB, mResponseQueue.Peek)
         WalkItemSalesTaxGroupQueryRs(ParsedList, mResponseQueue.Dequeue)
         SyncLock mItemSalesTaxGroupParsedQueue
             mItemSalesTaxGroupParsedQueue.Enqueue(ParsedList)
         End SyncLock
         ' A new list each time, so a list already handed to the writer is not filled again here.
         ParsedList = New List(Of ItemSalesTaxGroup)
         RaiseEvent StatusEvent("QuickBooks Queried")
         If gCancel Then
            Exit Sub
         End If
         Do While mRecordCount < gtotalRecord
            If gCancel Then
               Exit Sub
            End If
            ' Fetching pauses while more than 10 parsed blocks are waiting in the queue, checking
            ' again every 100 ms.
            Do While mItemSalesTaxGroupParsedQueue.Count > 10
               Thread.Sleep(100)
            Loop
            ' Continues the iterator by the ID the first reply set, refreshing gResponse and
            ' gRetCount for the lines below.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTaxGroup, False, gIteratorID)
            mResponseQueue.Enqueue(gResponse)
            ParsedList = New List(Of ItemSalesTaxGroup)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkItemSalesTaxGroupQueryRs(ParsedList, mResponseQueue.Dequeue)
            SyncLock mItemSalesTaxGroupParsedQueue
                mItemSalesTaxGroupParsedQueue.Enqueue(ParsedList)
            End SyncLock
            ' gRetCount is the size of the block just read, so the loop ends once every record the
            ' first reply announced has been fetched.
            mRecordCount += CInt(gRetCount)
         Loop
      Catch ex As Exception
         ' An abort from the writer arrives here as an exception whose message is matched by text;
         ' it and cancellation end the thread without logging.
         If ex.Message.Contains("Thread was being aborted") Or gCancel Then
            Exit Sub
         Else
            glog.LogEntry(gError, "Error" & "GetRecordsFromQb" & " " & " ItemSalesTaxGroup " & "  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
            Exit Sub
         End If

      End Try
   End Sub
   ''' <summary>
   ''' Single-threaded block load: each block is fetched, parsed and written before the next is
   ''' requested. The first reply sets gtotalRecord, and the loop then continues the iterator until
   ''' mRecordCount reaches it.
   ''' </summary>
   Private Function PopulateBlock() As Boolean
      Dim XMLFileName As String = ""
      Try
         gRecordSent = 0
         mRecordCount = 0
         itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

         RaiseEvent StatusEvent("Querying QuickBooks")
         If gCancel Then
            RaiseEvent CancelEvent()
            Return False
         End If
         GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTaxGroup, True, "")
         RaiseEvent StatusEvent("QuickBooks Queried")
         If gCancel Then
            RaiseEvent CancelEvent()
            Return False
         End If
         ' Parses the first block before any database work, so a failed first reply leaves the
         ' table untouched.
         WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "")
         RaiseEvent StatusEvent("Sending records to database")
         If gCancel Then
            RaiseEvent CancelEvent()
            Return False
         End If
         ' The table is cleared only once the first reply is known good.
         If Not FirstReplyIsGood(TableNameQB) Then Return False
         If OpenDatabaseConnection() = False Then
            glog.LogEntry(gError, "Error Populating " & "ItemSalesTaxGroup" & " Table. NO database connection.", gMyName)
            RaiseEvent CancelEvent()
            Return False
         End If
         If gAppendData = "del" And gCreateTablesFromScratch Then
            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
         ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
            DeleteRecordFromDB(TableNameDB)
         End If
         AppendStartQuery(TableNameDB)
         SendResponseToDatabase(itemSalesTaxGroupList)


         ' Example: a first reply of 500 with 700 remaining gives gtotalRecord 1200, and the loop
         ' then fetches two more blocks of 500 and 200.
         gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
         mRecordCount += CInt(gRetCount)
         ' Records progress as the running count after each written block.
         TracePopulateSave(TableNameQB, mRecordCount.ToString)
         Do While mRecordCount < gtotalRecord

            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

            RaiseEvent StatusEvent("Querying QuickBooks")


            If gCancel Then
               RaiseEvent CancelEvent()
               Return False
            End If

            GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTaxGroup, False, gIteratorID)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
               RaiseEvent CancelEvent()
               Return False
            End If
            ' The count grows before the block is written, so the next loop test uses records
            ' fetched, not records written.
            mRecordCount += CInt(gRetCount)
            WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "")
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
               RaiseEvent CancelEvent()
               Return False
            End If
            SendResponseToDatabase(itemSalesTaxGroupList)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
         Loop
         If gCancel Then Return False
         AppendEndQuery(TableNameDB)
         Return True

      Catch ex As Exception
         glog.LogEntry(gError, "Error" & "Populating Block" & " " & " ItemSalesTaxGroup " & "  Table. " & ex.Message, gMyName)


         NewError(TableNameQB, "Error Populating Block ", ex.Message)
         Return False
      End Try
   End Function

End Class
