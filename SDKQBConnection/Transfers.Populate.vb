' Loads every Transfer record from QuickBooks into the transfer database table by one of three
' paths. Populate first asks QuickBooks for a record count. A count within
' gTask.AmountRecordsPerQuery is fetched with one query. Larger counts go to PopulateBlock, which
' fetches and writes one page at a time through an iterator, or to PopulateBlockMultiThreat, which
' writes pages that GetRecordsFromQb queues from a second thread. Every path reads shared globals
' such as gResponse, gStatusCode, gRetCount and gtotalRecord, clears the table only after a good
' first reply and an open connection, and checks gCancel between steps.
Option Strict Off
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Imports SDKQBConnection.Module_SDKCore

Partial Public Class Transfers
    ''' <summary>
    ''' Returns True only when records were parsed and written with no cancel during the write.
    ''' Failures, cancels and the "no matching object" message all return False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Transfer Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Transfer Table.")
            gRecordSent = 0

            transferList = New List(Of Transfer)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' GetRecordCount leaves the count as a string in gRetCount. The string "0" skips all
            ' querying and drops to the status-message check at the end. A count that does not
            ' parse as an integer takes the single-query path below.
            GetRecordCount(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    ' Example: 2500 records with 1000 per query take a paged path, while exactly
                    ' 1000 records are fetched by the single query below.
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            ' Both paged methods return their own result, so nothing after this
                            ' point runs for large tables.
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
                ' The reply is read from gResponse, and an empty gResponse is treated as a failed
                ' request and logged with gStatusMessage.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "Transfer: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' GetAttributes runs on the reply before gStatusCode and gStatusMessage are read.
                ' Code "0" leads to the write; any other code falls through to the message check
                ' at the end.
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")

                    ' With no response argument, WalkTransferQueryRs parses gResponse and appends
                    ' one Transfer per TransferRet to transferList.
                    WalkTransferQueryRs(transferList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The table is only cleared after QuickBooks has answered with status 0 and
                    ' the connection is open, so a failed query or connection leaves existing rows
                    ' in place. With gCreateTablesFromScratch the table is recreated, otherwise its
                    ' rows are deleted.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Transfer Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    AppendStartQuery(TableNameDB)
                    ' The table is cleared only when gAppendData is "del"; any other value adds
                    ' the new rows to those already stored.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' gtotalRecord switches from the QuickBooks count to the number of parsed
                    ' records, and gRecordSent restarts at 0 for the write.
                    gtotalRecord = transferList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(transferList)

                    ' A cancel during the write returns False without AppendEndQuery and without
                    ' raising CancelEvent here.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)

                    Return True
                End If
            End If

            ' This exact status text is logged as a warning rather than an error, since the table
            ' may be empty or unsupported, but the result is still False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Transfer is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  Transfer   Table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch f As System.Exception
            glog.LogEntry(gError, "Error Populating Transfer  Table. " & f.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", f.Message, "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Overlaps QuickBooks reads with database writes. GetRecordsFromQb parses pages into
    ''' mTransferParsedQueue while this loop dequeues and writes them. The reader thread is aborted
    ''' on cancel, on connection failure and on exceptions.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim _startRecord As String = ""
        Dim _totRecord As Integer = gtotalRecord
        Dim _thread As System.Threading.Thread = Nothing
        Try
            ' Both queues and mRecordCount are recreated before the reader starts, so pages or
            ' counts left from an earlier run are never written.
            mResponseQueue = New Queue(Of String)
            mTransferParsedQueue = New Queue(Of List(Of Transfer))
            mRecordCount = 0
            transferList = New List(Of Transfer)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only once the reader has parsed the first page and the
            ' connection is open, so a failed query or connection leaves existing rows in place.
            _thread = New System.Threading.Thread(AddressOf GetRecordsFromQb)
            _thread.Start()
            ' FirstBlockParsed receives the reader thread and a function that reads the
            ' parsed-queue length. When it returns False the table is untouched, and CancelEvent
            ' is raised only if gCancel is set.
            If Not FirstBlockParsed(_thread, Function() mTransferParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            If Not OpenDatabaseConnection() Then
                _thread.Abort()
                glog.LogEntry(gError, "Error Populating Transfer Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            AppendStartQuery(TableNameDB)
            ' Example: 2500 records at 1000 per query start _totRecord at 2500. Three dequeued
            ' pages take it to 1500, 500 and -500, ending the loop after the third write.
            Do While _totRecord > 0
                If gCancel Then
                    _thread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Waits for the reader by re-checking cancel and the queue on every pass, with a
                ' short sleep. Once the reader has ended with nothing left to write, the loop
                ' ends; a reader that failed before reading every record ends the load without
                ' the end query.
                If mTransferParsedQueue.Count = 0 Then
                    If Not _thread.IsAlive AndAlso mTransferParsedQueue.Count = 0 Then
                        ' If mRecordCount, which the reader sets from the replies, has reached
                        ' gtotalRecord, the loop ends normally and the end query runs; otherwise
                        ' the load fails.
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat Transfer  Table. Reader stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    System.Threading.Thread.Sleep(10)
                    Continue Do
                End If
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    _thread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The countdown subtracts the configured page size, not the size of the page just
                ' dequeued.
                _totRecord = _totRecord - gTask.AmountRecordsPerQuery
                ' The reader enqueues under the same lock, so Dequeue never runs during its
                ' Enqueue.
                SyncLock mTransferParsedQueue
                    transferList = mTransferParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(transferList)
                transferList = New List(Of Transfer)
            Loop

            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True
        Catch f As System.Exception
            If _thread IsNot Nothing Then
                _thread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat Transfer  Table. " & f.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", f.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs on the second thread for PopulateBlockMultiThreat. It opens an iterator and sets
    ''' gtotalRecord and mRecordCount from the first reply. It then requests pages with gIteratorID
    ''' until mRecordCount reaches gtotalRecord, pushing each parsed page as a new list onto
    ''' mTransferParsedQueue. The consumer learns of an early end only through IsAlive.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim _transferListTmp As New List(Of Transfer)
        Try
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            If gResponse <> "" Then GetAttributes(TableNameQB)
            ' A failed first reply ends the thread without queuing anything; gResponse is only
            ' checked for status when it is non-empty.
            If gResponse = "" OrElse gStatusCode <> "0" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Transfer  Table. " & gStatusMessage, gMyName, False)
                Return
            End If
            mResponseQueue.Enqueue(gResponse)
            ' Example: a first reply of 1000 records with 1500 remaining sets gtotalRecord to 2500
            ' and mRecordCount to 1000, so two more pages of 1000 follow.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount = CInt(gRetCount)
            ' Peek then Dequeue hand the same reply to the trace and to the parser, leaving
            ' mResponseQueue empty after each page.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)

            WalkTransferQueryRs(_transferListTmp, mResponseQueue.Dequeue)
            SyncLock mTransferParsedQueue
                mTransferParsedQueue.Enqueue(_transferListTmp)
            End SyncLock

            _transferListTmp = New List(Of Transfer)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If
            ' mRecordCount grows by each reply's gRetCount, so the loop follows what QuickBooks
            ' actually returned.
            Do While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' Holds off the next request while more than 10 parsed pages are queued.
                Do While mTransferParsedQueue.Count > 10
                    System.Threading.Thread.Sleep(100)
                Loop

                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                _transferListTmp = New List(Of Transfer)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                Call WalkTransferQueryRs(_transferListTmp, mResponseQueue.Dequeue)
                SyncLock mTransferParsedQueue
                    mTransferParsedQueue.Enqueue(_transferListTmp)
                End SyncLock
                mRecordCount += Integer.Parse(gRetCount)
            Loop
        Catch f As System.Exception
            ' Abort and cancel end the thread silently; any other exception is logged and
            ' recorded.
            If f.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Transfer  Table. " & f.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", f.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Fetches, parses and writes each page before requesting the next, so only one page's list is
    ''' held at a time.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0

            transferList = New List(Of Transfer)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' True opens a new iterator; later requests pass False with gIteratorID to continue
            ' it.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The first reply is checked, and the connection opened, before the table is cleared.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            WalkTransferQueryRs(transferList)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Transfer Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            AppendStartQuery(TableNameDB)
            SendResponseToDatabase(transferList)
            ' The totals come from the first reply after it is written. Example: 500 returned with
            ' 250 remaining gives 750 in total and 500 counted, so one more request follows.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do While mRecordCount < gtotalRecord
                transferList = New List(Of Transfer)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The running count rises before the page is parsed or written, so a cancel after
                ' this point leaves it ahead of what was stored.
                mRecordCount += Integer.Parse(gRetCount)

                WalkTransferQueryRs(transferList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(transferList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Loop

            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True
        Catch f As System.Exception
            glog.LogEntry(gError, "Error Populating Block Transfer  Table. " & f.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", f.Message, "", Nothing)
            Return False
        End Try
    End Function

End Class
