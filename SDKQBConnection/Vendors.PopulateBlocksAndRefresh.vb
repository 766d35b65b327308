' Loads QuickBooks vendor records into a database table in batches, and applies incremental
' refreshes that first remove vendors QuickBooks reports as deleted. A full load either uses a
' reader thread that fills a queue while the calling thread writes, or a single thread that
' alternates query and write. The reader and writer share mVendorParsedQueue, locked on every
' enqueue and dequeue, along with the counters mRecordCount and gtotalRecord, which the reader
' sets from each reply's returned and remaining counts. Both full loads wrap their writes between
' AppendStartQuery and AppendEndQuery, and in "del" mode they recreate or empty the table after
' the first batch is in hand. A cancel seen through gCancel makes any of them return False without
' the end query.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.Data.SqlClient
Imports Enumerations

Partial Public Class Vendors

    ''' <summary>
    ''' Consumer side of the threaded load: starts GetRecordsFromQb on its own thread, then dequeues
    ''' each parsed batch and writes it with SendResponseToDatabase. It stops when the remaining
    ''' count reaches zero or less, or when the reader has ended with the queue empty. The returned
    ''' value is True only after AppendEndQuery; cancel, no connection, a failed first batch, a
    ''' reader that stopped short, or an exception give False.
    ''' </summary>
    Private Function PopulateBlockMultiThreat() As Object

        Dim lstrIteratorID As String = ""

        ' Holds gtotalRecord as it stands when the method starts, before the reader sets it from
        ' the first reply; each written batch subtracts AmountRecordsPerQuery.
        Dim lintRecordRemaining As Integer = gtotalRecord
        Dim thrQuery As Thread = Nothing
        Try

            mResponseQueue = New Queue(Of String)
            mVendorParsedQueue = New Queue(Of List(Of Vendor))
            mRecordCount = 0
            vendorList = New List(Of Vendor)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' The reader starts before the database connection opens, so querying QuickBooks
            ' overlaps with connecting; the connection-failure, cancel and exception paths abort
            ' it.
            thrQuery = New Thread(AddressOf GetRecordsFromQb)
            thrQuery.Start()

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Vendor Table. NO database connection.", gMyName, False)
                thrQuery.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only once the reader has parsed its first batch.
            If Not FirstBlockParsed(thrQuery, Function() mVendorParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            ' In "del" mode the table is either recreated or emptied before any batch is written.
            If gAppendData = "del" And gCreateTablesFromScratch = True Then
                gDatabaseDLL.CreateTable _
                (gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)

            End If


            ' Called once, after the table is ready and before the first batch is written; it is
            ' paired with AppendEndQuery on the success path.
            AppendStartQuery(TableNameDB)

            Do

                If gCancel = True Then
                    thrQuery.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' When no parsed batch is waiting yet, control waits briefly and jumps straight to
                ' Loop. The remaining count is not checked again until a batch has been written.
                ' Once the reader has ended with nothing left to write, the loop ends; a reader
                ' that failed before reading every record ends the load without the end query.
                If mVendorParsedQueue.Count = 0 Then
                    If Not thrQuery.IsAlive AndAlso mVendorParsedQueue.Count = 0 Then
                        ' Example: gtotalRecord 1200, and the reader added 500, 500 and 200 to
                        ' mRecordCount, so 1200 >= 1200 and the load finishes normally.
                        If mRecordCount >= gtotalRecord Then GoTo FinishProcessingQueue
                        glog.LogEntry(gError, "Populate Block MultiThreat Vendor  Table. Reader stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    ' The 10 ms pause keeps the wait from spinning while the reader fetches the
                    ' next reply.
                    Thread.Sleep(10)
                    GoTo WaitForMoreRecords
                End If

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    thrQuery.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Example: gtotalRecord 1200 at entry and 500 records per query leave 700, then
                ' 200, then -300, so the third batch ends the loop. The subtraction counts a full
                ' query per batch, not the batch's actual size.
                lintRecordRemaining = lintRecordRemaining - gTask.AmountRecordsPerQuery
                ' Locks the same object the reader locks when enqueuing, since Queue(Of T) is not
                ' safe for concurrent use.
                SyncLock mVendorParsedQueue
                    vendorList = mVendorParsedQueue.Dequeue()
                End SyncLock

                SendResponseToDatabase(vendorList)

                vendorList = New List(Of Vendor)
WaitForMore:
                ' Both targets leave the batch step: WaitForMoreRecords repeats the loop from the
                ' cancel check, and FinishProcessingQueue leaves the loop.
                If lintRecordRemaining > 0 Then
                    GoTo WaitForMoreRecords
                Else
                    GoTo FinishProcessingQueue
                End If
WaitForMoreRecords:
            Loop

FinishProcessingQueue:


            ' A cancel seen after the loop skips AppendEndQuery, so the load is not closed as
            ' complete.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True


        Catch excep As Exception
            ' Stops the reader so it does not keep querying QuickBooks and filling the queue after
            ' the writer has given up.
            If thrQuery IsNot Nothing Then thrQuery.Abort()
            glog.LogEntry(gError, "Populate Block MultiThreat Vendor  Table. " & excep.Message, gMyName, False)
            NewError(Vendors.TableNameQB, "PopulateBlockMultiThreat", excep.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Producer side of the threaded load: fetches replies one after another, parses each into a
    ''' List(Of Vendor) and enqueues it for PopulateBlockMultiThreat. It returns quietly on cancel
    ''' and on the consumer's abort; other errors are logged and end the thread, which the consumer
    ''' then sees as a dead reader.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim lVendorList As New List(Of Vendor)
        Try
            ' The first call passes True and an empty id; every later call passes False and the
            ' gIteratorID left by the previous reply.
            GetRecordAndDataStart(TableNameQB, qbTableName.Vendor, True, "")
            ' An empty reply ends the thread with nothing enqueued, leaving the consumer to notice
            ' the stopped reader.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Vendor  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            mResponseQueue.Enqueue(gResponse)
            ' Example: 500 returned and 700 remaining give gtotalRecord 1200 and mRecordCount 500,
            ' so the loop below keeps requesting until the returned counts reach 1200.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkVendorQueryRs(lVendorList, mResponseQueue.Dequeue, False, False)
            SyncLock mVendorParsedQueue
                mVendorParsedQueue.Enqueue(lVendorList)
            End SyncLock
            lVendorList = New List(Of Vendor)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                Exit Sub
            End If
            Do While mRecordCount < gtotalRecord
                If gCancel = True Then
                    Exit Sub
                End If
                ' The reader pauses while more than 10 parsed batches are queued.
                Do While mVendorParsedQueue.Count > 10
                    Thread.Sleep(100)
                Loop
                GetRecordAndDataStart(TableNameQB, qbTableName.Vendor, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                lVendorList = New List(Of Vendor)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkVendorQueryRs(lVendorList, mResponseQueue.Dequeue, False, False)
                SyncLock mVendorParsedQueue
                    mVendorParsedQueue.Enqueue(lVendorList)
                End SyncLock
                ' Only each reply's returned count advances the loop; gtotalRecord is not
                ' recomputed after the first reply.
                mRecordCount += Integer.Parse(gRetCount)

            Loop


        Catch excep As Exception
            ' A ThreadAbortException from the consumer's Abort, or any error during a cancel, is
            ' swallowed without logging.
            If excep.Message.Contains("Thread was being aborted") Or gCancel Then
            Else
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Vendor  Table. " & excep.Message, gMyName, False)
                NewError(Vendors.TableNameQB, "GetRecordsFromQb", excep.Message, "", Nothing)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Single-threaded load: each reply is fetched, parsed and written before the next request is
    ''' made. It returns True only after AppendEndQuery.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try

            gRecordSent = 0
            mRecordCount = 0
            vendorList = New List(Of Vendor)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordAndDataStart(TableNameQB, qbTableName.Vendor, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' If the first reply fails this check, the load stops before the table is recreated or
            ' emptied.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            ' Passes an empty string rather than the reply text, unlike the threaded reader, which
            ' hands over the dequeued response.
            WalkVendorQueryRs(vendorList, "", False, False)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Vendor Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch = True Then
                gDatabaseDLL.CreateTable _
                    (gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)

            End If


            AppendStartQuery(TableNameDB)

            SendResponseToDatabase(vendorList)

            ' Computed after the first write from the first reply's counts, since no other request
            ' has been made. For example, 500 returned and 700 remaining give 1200, so the loop
            ' runs while fewer than 1200 have been counted.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)

            ' Unlike the threaded reader, this trace records the running count instead of the
            ' reply.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Do While mRecordCount < gtotalRecord

                vendorList = New List(Of Vendor)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                GetRecordAndDataStart(TableNameQB, qbTableName.Vendor, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                mRecordCount += Integer.Parse(gRetCount)
                WalkVendorQueryRs(vendorList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(vendorList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Loop

            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True

        Catch excep As Exception
            glog.LogEntry(gError, "Error Populating Block Vendor  Table. " & excep.Message, gMyName, False)
            NewError(Vendors.TableNameQB, "PopulateBlock", excep.Message, "", Nothing)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Incremental update: removes the vendors QuickBooks lists as deleted, then requests changed
    ''' vendors and writes them with mRefreshing set. It returns True only when the status code is
    ''' "0", the batch is written and no cancel occurred.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing Vendor Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Vendor Table.")

            gRecordSent = 0

            vendorList = New List(Of Vendor)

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

            ' Runs before the change query; errors inside it are logged there and do not stop the
            ' refresh.
            HandlesDeletedListFromQB()

            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Vendor)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty reply is logged with gStatusMessage and ends the refresh before any
            ' parsing.
            If gResponse = "" Then
                glog.LogEntry(gError, "Vendor: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' The branch below is chosen from gStatusCode and gStatusMessage as they stand after
            ' this call.
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)

                WalkVendorQueryRs(vendorList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' For a refresh, the total is the size of the parsed batch rather than counts from
                ' QuickBooks.
                gtotalRecord = vendorList.Count
                gRecordSent = 0
                ' mRefreshing is True only around this send, and is set back to False once the
                ' send returns normally.
                mRefreshing = True
                SendResponseToDatabase(vendorList)
                mRefreshing = False

                If gCancel Then
                    Return False
                End If
                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

                ' Both "no matching object" messages mean nothing changed since the last run; each
                ' is logged as information, yet the method still returns False.
                glog.LogEntry(gInfo, "Vendor table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False

            ElseIf gStatusMessage = "Vendor table. A query request did not find a matching object in QuickBooks" Then

                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False

            Else

                glog.LogEntry(gError, "Error Refreshing Vendor table. " & gStatusMessage, gMyName, False)
                Return False

            End If

        Catch excep As Exception
            glog.LogEntry(gError, "Error Refreshing Vendor table. " & excep.Message, gMyName, False)
            NewError(Vendors.TableNameQB, "RefreshFromQB", excep.Message, "", Nothing)
            Return False

        End Try

    End Function


    ''' <summary>
    ''' For each vendor QuickBooks reports as deleted, removes its rows from the child tables and
    ''' then the vendor row. Errors are logged and swallowed, so the refresh that calls it goes on.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()

        Try

            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.Vendor)

            GetAttributesListDeleted()

            ' Only a status code of "0" for the deleted-list reply leads to any deletion.
            If gStatusCode = "0" Then

                WalkListDeletedRetQueryRs()
                Dim wasDeleted As Boolean = False

                'CASCADE delete 

                For Each objListdelet In gListDeletedRetList

                    Dim lVendor As New Vendor

                    lVendor.ListID = objListdelet.ListID

                    ' Contact rows are read first because their ListIDs are the keys of the
                    ' additional contacts that must be removed before them.
                    dataReaderObject = GetDataRecordsByTableChildName("contactsret", lVendor.ListID)

                    Do While dataReaderObject.Read

                        Dim contact As New ContactsRet

                        contact.SetDataFromDB(dataReaderObject)

                        lVendor.contactsRetList.Add(contact)

                    Loop

                    ' The shared dataReaderObject is closed before the next query reassigns it.
                    dataReaderObject.Close()

                    For Each objContactsRet In lVendor.contactsRetList

                        dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", objContactsRet.ListID)

                        Do While dataReaderObject.Read

                            Dim lAdditionalContact As New AdditionalContact

                            lAdditionalContact.SetDataFromDB(dataReaderObject)

                            objContactsRet.additionalContactList.Add(lAdditionalContact)

                        Loop

                        dataReaderObject.Close()

                    Next

                    ' Grandchild rows go first, then contacts, then rows keyed directly by the
                    ' vendor ListID, and the vendor row last, so no child row outlives its parent.
                    For Each objContactsRet In lVendor.contactsRetList

                        DeleteChildRecordFromDB("additionalcontactret", objContactsRet.ListID)

                    Next

                    DeleteChildRecordFromDB("contactsret", lVendor.ListID)
                    DeleteChildRecordFromDB("additionalcontactret", objListdelet.ListID)
                    DeleteChildRecordFromDB("additionalnotesret", objListdelet.ListID)
                    DeleteChildRecordFromDB("prefillaccountret", objListdelet.ListID)

                    ' Only when wasDeleted comes back True is the item's PrintData logged under
                    ' "ListDeleted".
                    DeleteListRecordFromDB(TableNameDB, objListdelet.ListID, wasDeleted)
                    If wasDeleted = True Then
                        glog.LogEntry(gInfo, objListdelet.PrintData, "ListDeleted", False)
                    End If

                Next

            End If

        Catch excep As Exception
            ' The error is recorded but not rethrown, so RefreshFromQB continues to the change
            ' query.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Vendor table. " & excep.Message, gMyName, False)
            NewError(Vendors.TableNameQB, "HandlesDeletedListFromQB", excep.Message, "", Nothing)

        End Try

    End Sub

End Class
