' Copies QuickBooks credit memo transactions into a database table, either as a full populate or
' as an incremental refresh. Populate first asks QuickBooks for a record count, then uses one
' request, a sequential block loop, or a background reader thread that parses blocks into a locked
' queue which the calling thread drains to the database. Every path parses replies with
' WalkCreditMemoQueryRs into a list and writes it with SendResponseToDatabase. All paths share
' globals such as gResponse, gRetCount, gtotalRecord and gCancel, and each request overwrites
' them. In delete mode, populate recreates or empties the table before writing, while refresh
' first removes transactions QuickBooks reports as deleted and never clears the table.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports Enumerations

Partial Public Class CreditMemos
  Public creditMemoList As List(Of CreditMemo) = New List(Of CreditMemo)
  Public creditMemoListToUpd As List(Of CreditMemo) = New List(Of CreditMemo)

  ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in append mode.
  Private mRefreshing As Boolean = False
  ''' <summary>
  ''' QuickBooks-side name, used in requests, logs and error records; TableNameDB below is the
  ''' database table the rows are written to.
  ''' </summary>
  Public Const TableNameQB As String = "CreditMemo"
  Public Const TableNameDB As String = "creditmemo"

  Public Const EnumTableName As qbTableName = qbTableName.CreditMemo

  ''' <summary>
  ''' Capability flags for this table; none of them is read inside this class's shown methods.
  ''' </summary>
  Public Const InsertAllows As Boolean = True
  Public Const UpdateAllows As Boolean = True
  Public Const DeleteAllows As Boolean = True
  Public Const FullPopulate As Boolean = True

  ''' <summary>
  ''' Running count of records read from QuickBooks. It is written by the reader thread and read by
  ''' PopulateBlockMultiThreat to decide whether a stopped reader finished.
  ''' </summary>
  Private mRecordCount As Integer = 0
  Public Event StatusEvent As StatusEventEventHandler
  Public Event RecordEvent As RecordEventEventHandler
  Public Event CancelEvent As CancelEventEventHandler

  ''' <summary>
  ''' Raw reply strings; each is enqueued and then dequeued straight away by the reader, so it holds
  ''' at most one reply at a time.
  ''' </summary>
  Private mResponseQueue As Queue(Of String) = New Queue(Of String)
  ''' <summary>
  ''' Hand-off between the reader thread and the database writer; every Enqueue and Dequeue is done
  ''' under SyncLock on this queue.
  ''' </summary>
  Private mCreditMemoParsedQueue As Queue(Of List(Of CreditMemo)) = New Queue(Of List(Of CreditMemo))

#Region "Populate From QB"

  '''----------------------------------------------------------------------------------------------------------
  ''' Populate CreditMemo from QuickBooks.
  '''----------------------------------------------------------------------------------------------------------
  Public Function Populate() As Boolean
    Try
      glog.LogEntry(gInfo, "Populating " & TableNameQB & " Table.", gMyName, False)
      RaiseEvent StatusEvent("Populating " & TableNameQB & " Table.")
      gRecordSent = 0 'Reset the counter to 0 for populate and refresh function
      creditMemoList = New List(Of CreditMemo)
      RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
      If gCancel Then
        RaiseEvent CancelEvent()
        Return False
      End If
      ' Sets gRetCount, the record total QuickBooks reports for this table.
      GetRecordCount(TableNameQB, qbTableName.CreditMemo)
      ' A count of "0" skips the request entirely and falls through to the status-message check
      ' below, so Populate returns False when there is no data.
      If gRetCount = "0" Then
        'There is no data in QuickBooks to populate
      Else
        ' Only a parsable count larger than one block size switches to block reading. For example,
        ' 2500 records with 1000 per query goes to the block routines, 800 stays here, and an
        ' unparsable count also stays here.
        If Integer.TryParse(gRetCount, gtotalRecord) Then
          If gtotalRecord > gTask.AmountRecordsPerQuery Then
            If gPopulateMultiThreading Then Return PopulateBlockMultiThreat()
            Return PopulateBlock()
          End If
        End If


        RaiseEvent StatusEvent("Querying QuickBooks")
        If gCancel Then
          RaiseEvent CancelEvent()
          Return False
        End If
        ' A single request for the whole table; its reply lands in gResponse, which the
        ' empty-reply check below tests.
        SendRequestToQB(TableNameQB, qbTableName.CreditMemo)
        RaiseEvent StatusEvent("QuickBooks Queried")
        If gCancel Then RaiseEvent CancelEvent() : Return False
        If gResponse = "" Then
          glog.LogEntry(gError, "CreditMemo" & ": " & gStatusMessage, gMyName, False)
          Return False
        End If
        ' Fills gStatusCode and gStatusMessage from the reply; only status "0" leads to parsing
        ' and writing.
        GetAttributes(TableNameQB)

        If gStatusCode = "0" Then
          TracePopulateSave(TableNameQB, "")
          WalkCreditMemoQueryRs(creditMemoList, "", False, False)
          RaiseEvent StatusEvent("Sending records to database")
          If gCancel Then  RaiseEvent CancelEvent() : Return False

          ' Here the append-start step runs before the connection is opened, whereas both block
          ' routines open the connection and clear the table first.
          AppendStartQuery(TableNameDB)
          If Not OpenDatabaseConnection() Then
            glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName, False)
            RaiseEvent CancelEvent()
            Return False
          End If
          ' In "del" mode, the table is rebuilt when tables are created from scratch; otherwise
          ' its rows are deleted. Any other gAppendData value keeps the existing rows.
          If gAppendData = "del" And gCreateTablesFromScratch Then
            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
          ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
            DeleteRecordFromDB(TableNameDB, True)
          End If

          ' The total is reset to the parsed list size, and the sent counter to zero, just before
          ' writing.
          gtotalRecord = creditMemoList.Count
          gRecordSent = 0
          SendResponseToDatabase(creditMemoList)
          If gCancel Then
            Return False
          End If
          AppendEndQuery(TableNameDB)
          Return True
        End If
      End If

      ' This exact message means QuickBooks found nothing, so it is logged as a warning rather
      ' than an error.
      If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
        glog.LogEntry(gWarning, "CreditMemo" & " is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
        Return False
      Else
        glog.LogEntry(gError, "Error Populating " & " " & TableNameQB & " " & " " & " Table. " & gStatusMessage, gMyName, False)
      End If
      Return False


    Catch ex As Exception
      glog.LogEntry(gError, "Error Populating " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
      NewError(TableNameQB, "Populate", ex.Message, "", Nothing)
      Return False
    End Try
  End Function

#Region "Multi-Thread Populate Routines"

  '''----------------------------------------------------------------------------------------------------
  ''' Populate Block with multiple threat option.
  '''----------------------------------------------------------------------------------------------------
  Private Function PopulateBlockMultiThreat()
    Dim related As String = ""  'For possible future use
    ' Captured from the count query before the reader starts. Each loop pass subtracts one block
    ' size, e.g. 2500 with 1000 per query gives passes at 2500, 1500 and 500.
    Dim recordRemainsCount As Integer = gtotalRecord
    Dim qbThread As System.Threading.Thread = Nothing

    Try
      mResponseQueue = New Queue(Of String)
      mCreditMemoParsedQueue = New Queue(Of List(Of CreditMemo))
      mRecordCount = 0
      creditMemoList = New List(Of CreditMemo)
      RaiseEvent StatusEvent("Querying QuickBooks")
      If gCancel Then
        RaiseEvent CancelEvent()
        Return False
      End If
      ' The QuickBooks reader starts before the connection is opened, so the query overlaps the
      ' database preparation. The table is recreated or cleared only once the first block is
      ' parsed.
      qbThread = New System.Threading.Thread(AddressOf GetRecordsFromQb)
      ' The reader thread fills mCreditMemoParsedQueue while this thread opens the database and
      ' then writes blocks.
      qbThread.Start()
      If Not OpenDatabaseConnection() Then
        ' The reader is stopped on every early exit, so it does not keep querying QuickBooks with
        ' nothing draining its output.
        qbThread.Abort()
        glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName, False)
        RaiseEvent CancelEvent()
        Return False
      End If
      ' The table is cleared only once the first block has been read from QuickBooks.
      If Not FirstBlockParsed(qbThread, Function() mCreditMemoParsedQueue.Count, TableNameQB) Then
        If gCancel Then RaiseEvent CancelEvent()
        Return False
      End If
      If gAppendData = "del" And gCreateTablesFromScratch Then
        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
      ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
        DeleteRecordFromDB(TableNameDB, True)
      End If
      AppendStartQuery(TableNameDB)

      While recordRemainsCount > 0
        If gCancel Then
          qbThread.Abort()
          RaiseEvent CancelEvent()
          Return False
        End If
        ' Nothing parsed yet, so wait briefly and poll again. Once the reader has ended with
        ' nothing left to write, the loop ends; a reader that failed before reading every record
        ' ends the load without the end query.
        If mCreditMemoParsedQueue.Count = 0 Then
          ' A dead reader with an empty queue is a normal end only if mRecordCount reached
          ' gtotalRecord. Otherwise the method returns False without the append-end step.
          If Not qbThread.IsAlive AndAlso mCreditMemoParsedQueue.Count = 0 Then
            If mRecordCount >= gtotalRecord Then Exit While
            glog.LogEntry(gError, "Populate Block MultiThreat " & TableNameQB & "  Table. Reader stopped before all records were read.", gMyName, False)
            Return False
          End If
          Thread.Sleep(10)
          Continue While
        End If

        RaiseEvent StatusEvent("Sending records to database")
        If gCancel Then
          qbThread.Abort()
          RaiseEvent CancelEvent()
          Return False
        End If

        ' Counts down by a full block size even when the last block is shorter, so the loop ends
        ' once the remainder drops to zero or below.
        recordRemainsCount -= gTask.AmountRecordsPerQuery
        SyncLock mCreditMemoParsedQueue
          ' Only the dequeue is locked; the database write runs outside the lock so the reader can
          ' keep enqueuing.
          creditMemoList = mCreditMemoParsedQueue.Dequeue()
        End SyncLock
        SendResponseToDatabase(creditMemoList)
        creditMemoList = New List(Of CreditMemo)
      End While

      If gCancel Then
        Return False
      End If
      AppendEndQuery(TableNameDB)
      Return True

    Catch ex As Exception
      If qbThread IsNot Nothing Then
        qbThread.Abort()
      End If
      glog.LogEntry(gError, "Populate Block MultiThreat " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
      NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
      TraceErrorSave(TableNameQB, "")
      Return False
    End Try
  End Function


  '''----------------------------------------------------------------------------------------------------
  ''' GetRecordsFromQb with multiple threats
  '''----------------------------------------------------------------------------------------------------
  Private Sub GetRecordsFromQb()
    Dim tempList As New List(Of CreditMemo)
    Try
      ' True with an empty iterator ID starts a new QuickBooks iterator; later calls pass False
      ' and gIteratorID to continue it.
      GetRecordAndDataStart(TableNameQB, qbTableName.CreditMemo, True, "")
      If gResponse = "" Then
        glog.LogEntry(gError, "ErrorGetRecordsFromQb " & TableNameQB & "  Table. " & gStatusMessage, gMyName, False)
        Exit Sub
      End If
      mResponseQueue.Enqueue(gResponse)
      ' The first reply fixes the real total as records returned plus iterator remainder, e.g.
      ' 1000 returned and 1500 remaining gives 2500. This overwrites the count-query value.
      gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
      mRecordCount = Integer.Parse(gRetCount)

      TracePopulateSave(TableNameQB, mResponseQueue.Peek)
      ' The reply is peeked for tracing and then dequeued for parsing, so the response queue is
      ' empty again afterward.
      WalkCreditMemoQueryRs(tempList, mResponseQueue.Dequeue, False, False)
      SyncLock mCreditMemoParsedQueue
        mCreditMemoParsedQueue.Enqueue(tempList)
      End SyncLock
      ' A fresh list is created after each enqueue, so a block already handed to the writer is
      ' never appended to again.
      tempList = New List(Of CreditMemo)

      RaiseEvent StatusEvent("QuickBooks Queried")
      If gCancel Then Exit Sub

      While mRecordCount < gtotalRecord
        If gCancel Then Exit Sub
        ' Waits while more than 10 parsed blocks are pending before asking QuickBooks for the next
        ' block.
        While mCreditMemoParsedQueue.Count > 10
          Thread.Sleep(100)
        End While

        GetRecordAndDataStart(TableNameQB, qbTableName.CreditMemo, False, gIteratorID)
        mResponseQueue.Enqueue(gResponse)

        tempList = New List(Of CreditMemo)
        TracePopulateSave(TableNameQB, mResponseQueue.Peek)
        WalkCreditMemoQueryRs(tempList, mResponseQueue.Dequeue, False, False)
        SyncLock mCreditMemoParsedQueue
          mCreditMemoParsedQueue.Enqueue(tempList)
        End SyncLock
        ' Counted after the block is queued; the loop stops once the returned counts add up to the
        ' total from the first reply.
        mRecordCount += Integer.Parse(gRetCount)
      End While

    Catch ex As Exception
      ' An abort from the writer thread, or a user cancel, ends the reader silently; any other
      ' exception is logged and recorded.
      If ex.Message.Contains("Thread was being aborted") Or gCancel Then Exit Sub
      glog.LogEntry(gError, "ErrorGetRecordsFromQb " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
      NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
    End Try
  End Sub
#End Region

#Region "Populate With Block Reading"
  ''' <summary>
  ''' Reads, parses and writes one block at a time on the calling thread. The next block is
  ''' requested only after the previous one has been written.
  ''' </summary>
  Private Function PopulateBlock() As Boolean
    Try
      gRecordSent = 0
      mRecordCount = 0
      creditMemoList = New List(Of CreditMemo)

      RaiseEvent StatusEvent("Querying QuickBooks")
      If gCancel Then
        RaiseEvent CancelEvent()
        Return False
      End If
      GetRecordAndDataStart(TableNameQB, qbTableName.CreditMemo, True, "")
      RaiseEvent StatusEvent("QuickBooks Queried")
      If gCancel Then RaiseEvent CancelEvent() : Return False

      ' Stops here when the first block reply is unusable, before the database is opened or the
      ' table cleared.
      If Not FirstReplyIsGood(TableNameQB) Then Return False

      WalkCreditMemoQueryRs(creditMemoList, "", False, False)
      RaiseEvent StatusEvent("Sending records to database")
      If gCancel Then  RaiseEvent CancelEvent() : Return False

      If Not OpenDatabaseConnection() Then
        glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName, False)
        RaiseEvent CancelEvent()
        Return False
      End If
      If gAppendData = "del" And gCreateTablesFromScratch Then
        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
      ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
        DeleteRecordFromDB(TableNameDB, True)
      End If
      AppendStartQuery(TableNameDB)
      SendResponseToDatabase(creditMemoList)
      ' The total and running count are taken from the first reply after its block has been
      ' written. Each loop pass then adds that block's returned count.
      gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
      mRecordCount += Integer.Parse(gRetCount)
      ' Saves the running record count for tracing after each written block.
      TracePopulateSave(TableNameQB, mRecordCount.ToString)
      While mRecordCount < gtotalRecord
        creditMemoList = New List(Of CreditMemo)
        RaiseEvent StatusEvent("Querying QuickBooks")
        If gCancel Then
          RaiseEvent CancelEvent()
          Return False
        End If
        ' Continues the same iterator; gIteratorID and gRetCount are overwritten by each call.
        GetRecordAndDataStart(TableNameQB, qbTableName.CreditMemo, False, gIteratorID)

        RaiseEvent StatusEvent("QuickBooks Queried")
        If gCancel Then RaiseEvent CancelEvent() : Return False

        mRecordCount += Integer.Parse(gRetCount)
        WalkCreditMemoQueryRs(creditMemoList, "", False, False)
        RaiseEvent StatusEvent("Sending records to database")
        If gCancel Then  RaiseEvent CancelEvent() : Return False
        SendResponseToDatabase(creditMemoList)
        TracePopulateSave(TableNameQB, mRecordCount.ToString)
      End While

      If gCancel Then
        Return False
      End If
      AppendEndQuery(TableNameDB)
      Return True
    Catch ex As Exception
      glog.LogEntry(gError, "Error Populating Block " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
      NewError(TableNameQB, "PopulateBlock", ex.Message, "", Nothing)
      Return False
    End Try
  End Function
#End Region

#End Region

#Region "Refresh From QB"

  ' Refresh CreditMemo from QuickBooks.
  '''----------------------------------------------------------------------------------------------------------
  Public Function RefreshFromQB() As Boolean
    Try
      glog.LogEntry(gInfo, "Refreshing " & TableNameQB & " Table.", gMyName, False)
      RaiseEvent StatusEvent("Refreshing " & TableNameQB & " Table.")
      gRecordSent = 0 'Reset the counter to 0 for populate and refresh function
      creditMemoList = New List(Of CreditMemo)
      RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
      If gCancel Then RaiseEvent CancelEvent() : Return False

      RaiseEvent StatusEvent("Querying QuickBooks")
      If gCancel Then RaiseEvent CancelEvent() : Return False
      ' Deleted transactions are removed before changed records are fetched and written.
      HandlesDeletedTxnFromQB()
      ' Asks for changed records only; nothing is deleted or recreated here, so existing rows
      ' stay.
      SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.CreditMemo)
      '--------------------------------------------Valid response from QuickBooks--------------------------------
      RaiseEvent StatusEvent("QuickBooks Queried")
      If gCancel Then RaiseEvent CancelEvent() : Return False
      If gResponse = "" Then
        glog.LogEntry(gError, "CreditMemo" & ": " & gStatusMessage, gMyName, False)
        Return False
      End If
      GetAttributes(TableNameQB)
      If gStatusCode = "0" Then
        TraceRefreshSave(TableNameQB)
        WalkCreditMemoQueryRs(creditMemoList, "", False, False)
        RaiseEvent StatusEvent("Sending records to database")
        If gCancel Then RaiseEvent CancelEvent() : Return False
        gtotalRecord = creditMemoList.Count
        gRecordSent = 0
        ' The flag is raised only for this write and lowered right after it returns.
        mRefreshing = True
        SendResponseToDatabase(creditMemoList)
        mRefreshing = False
        If gCancel Then
            Return False
        End If
        Return True
      Else
        ' No matches means nothing changed since the last run; this is logged as information but
        ' still returns False.
        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
          glog.LogEntry(gInfo, TableNameQB & " table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
          Return False
        ElseIf gStatusMessage = "CreditMemo table. A query request did not find a matching object in QuickBooks" Then
          glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
        Else
          glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & gStatusMessage, gMyName, False)
          Return False
        End If
      End If
      Return False
    Catch ex As Exception
      glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & ex.Message, gMyName, False)
      NewError(TableNameQB, "RefreshFromQB", ex.Message, "", Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Removes every transaction QuickBooks reports as deleted for this table from the database.
  ''' Errors are logged and recorded but not rethrown, so the refresh continues.
  ''' </summary>
  Private Sub HandlesDeletedTxnFromQB()
    Dim isDeleted As Boolean
    Try

      SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.CreditMemo)
      GetAttributesTxnDeleted()
      If gStatusCode = "0" Then
        ' Fills gTxnDeletedRetList, which the loop below walks.
        WalkTxnDeletedRetQueryRs()
        isDeleted = False

        For Each txn As TxnDeletedRet In gTxnDeletedRetList
          ' Rows in the linked-transaction and line tables are removed by TxnID before the header
          ' row, so no child rows remain for a removed header.
          DeleteChildRecordFromDB("linkedtxnret", txn.TxnID)
          DeleteChildRecordFromDB("creditmemolineret", txn.TxnID)
          DeleteChildRecordFromDB("creditmemolinegroupret", txn.TxnID)
          DeleteTxnRecordFromDB(TableNameDB, txn.TxnID, isDeleted)
          ' Only a header row that DeleteTxnRecordFromDB reports as deleted gets its transaction
          ' data logged.
          If isDeleted Then
            glog.LogEntry(gInfo, txn.PrintData(), "TxnDeleted", False)
          End If
        Next
      End If

    Catch ex As Exception
      glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB " & TableNameQB & " table. " & ex.Message, gMyName, False)
      NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "", Nothing)
    End Try
  End Sub
#End Region

End Class
