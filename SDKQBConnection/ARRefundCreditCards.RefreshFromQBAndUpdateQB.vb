' Copies QuickBooks refund-by-credit-card transactions into a database table and pushes pending
' database adds and deletes back to QuickBooks. PopulateBlock loads the full set block by block
' through a QuickBooks iterator. RefreshFromQB first purges rows for transactions QuickBooks
' reports as deleted, then writes the records the refresh request returns. UpdateQB gathers
' pending add and delete rows with their applied-to children and sends each to DeleteRecords or
' AddRecords. All of these pass results through globals that the query helpers set (gResponse,
' gStatusCode, gStatusMessage, gRetCount, gIteratorID, dataReaderObject), so each helper must run
' before its globals are read.
Imports Enumerations.qbTableName
Imports Enumerations.fieldCaption
Imports SDKQBConnection.GlobalVariable
Imports SDKQBConnection.Module_SDKCore

Partial Public Class ARRefundCreditCards

    ''' <summary>
    ''' Loads the whole QuickBooks table into the database block by block. Returns False on cancel,
    ''' on a failed first reply, on a missing connection or on any exception.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            ' Counters and the list are reset so totals from an earlier run do not carry into this
            ' populate.
            gRecordSent = 0
            mRecordCount = 0
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' True with an empty iterator ID starts a new iterator; gRetCount,
            ' gIteratorRemainingCount and gIteratorID are read after this call to size and
            ' continue the loop below.
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.ARRefundCreditCard, True, "")


            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' A bad first reply returns before the database is opened, so an existing table is not
            ' emptied or recreated.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            ' Parses the first block's reply into the freshly created list.
            WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)

            RaiseEvent StatusEvent("Sending records to database")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'In order to get the bests performance we need to load the first block in to the memrory and then, send the data to the database

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ARRefundCreditCard Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' In "del" mode the table is either rebuilt or has all its rows deleted; any other
            ' gAppendData value appends to the existing rows.
            If gAppendData = "del" And gCreateTablesFromScratch = True Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' The table is recreated or emptied only after the first reply was checked and the
            ' connection opened, and before the first block is sent.

            AppendStartQuery(TableNameDB)
            ' Sends the first block between AppendStartQuery and the AppendEndQuery call at the
            ' end, so later blocks share that append.
            SendResponseToDatabase(aRRefundCreditCardList)

            ' Total is the records in this reply plus those the iterator still holds, e.g. 500
            ' returned with 1200 remaining gives 1700. The loop then runs until mRecordCount
            ' reaches 1700. Integer.Parse throws on a non-numeric count, which lands in the Catch
            ' below.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)

            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' Each pass fetches, parses and sends one more block, with a new list so earlier
            ' blocks are not sent twice.
            While mRecordCount < gtotalRecord
                aRRefundCreditCardList = New List(Of ARRefundCreditCard)
                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' False plus the stored gIteratorID continues the same iterator instead of
                ' starting over.
                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.ARRefundCreditCard, False, gIteratorID)


                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The block is counted from gRetCount before parsing, so the loop condition
                ' advances even if some records are not turned into objects.
                mRecordCount += Integer.Parse(gRetCount)
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                SendResponseToDatabase(aRRefundCreditCardList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While
            ' A cancel set during the last send returns False without closing the append through
            ' AppendEndQuery.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            ' Any exception is both logged and recorded through NewError against the QuickBooks
            ' table name.
            glog.LogEntry(gError, "Error Populating Block ARRefundCreditCard  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the table from QuickBooks in a single request with no iterator. Returns True only
    ''' when records were sent without cancel. A reply with nothing new also returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing ARRefundCreditCard Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ARRefundCreditCard Table.")
            gRecordSent = 0
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)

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

            ' Deleted transactions are purged before the refresh query, so rows QuickBooks no
            ' longer has are gone before new data is written.
            HandlesDeletedTxnFromQB()

            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.ARRefundCreditCard)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty response means no reply came back; the reason is taken from gStatusMessage.
            If gResponse = "" Then
                glog.LogEntry(gError, "ARRefundCreditCard: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' Sets gStatusCode and gStatusMessage from the reply; "0" is the only code treated as
            ' success.
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)

                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total for progress is the list size, since this whole refresh comes back in
                ' one reply.
                gtotalRecord = aRRefundCreditCardList.Count
                gRecordSent = 0

                ' mRefreshing is True only while this send runs, which marks the records as coming
                ' from a refresh rather than a populate.
                mRefreshing = True
                SendResponseToDatabase(aRRefundCreditCardList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "ARRefundCreditCard table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "ARRefundCreditCard table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing ARRefundCreditCard table. " & gStatusMessage, gMyName, False)
                Return False
            End If


        Catch ex As Exception

            glog.LogEntry(gError, "Error Refreshing ARRefundCreditCard table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For each transaction QuickBooks reports as deleted, removes linkedtxnret rows under each of
    ''' its appliedtotxnret rows, then those appliedtotxnret rows, then the main row. The children
    ''' are read first because linkedtxnret rows are keyed by the applied-to TxnIDs, which are only
    ''' known from the database. Errors are logged, not rethrown, so RefreshFromQB carries on.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, Enumerations.qbTableName.ARRefundCreditCard)
            GetAttributesTxnDeleted()

            ' Only a zero status walks the deleted-transaction list; otherwise nothing is purged.
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                ' Declared once outside the loop and passed to DeleteTxnRecordFromDB; the
                ' TxnDeleted log entry is written only when it is True after that call.
                Dim IsDeleted As Boolean = False
                For Each _tempTxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                    Dim _tempARRefundCreditCard As New ARRefundCreditCard
                    _tempARRefundCreditCard.TxnID = _tempTxnDeletedRet.TxnID
                    'linkedtxnret is child of appliedToTxnRet
                    dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", _tempARRefundCreditCard.TxnID)
                    Dim _tempAppliedRet As AppliedToTxnRet
                    While dataReaderObject.Read
                        _tempAppliedRet = New AppliedToTxnRet
                        _tempAppliedRet.SetDataFromDB(dataReaderObject)
                        _tempARRefundCreditCard.appliedToTxnRetList.Add(_tempAppliedRet)
                    End While
                    ' dataReaderObject is shared, so each reader is closed before the next query
                    ' reuses the field.
                    dataReaderObject.Close()

                    For Each _tempAppliedToTxnRet As AppliedToTxnRet In _tempARRefundCreditCard.appliedToTxnRetList
                        'Handles linkedtxnret of appliedtotxnret child
                        dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", _tempAppliedToTxnRet.TxnID)
                        Dim _templinkedTxnList As LinkedTxn
                        While dataReaderObject.Read
                            _templinkedTxnList = New LinkedTxn
                            _templinkedTxnList.SetDataFromDB(dataReaderObject)
                            _tempAppliedToTxnRet.linkedTxnList.Add(_templinkedTxnList)
                        End While
                        dataReaderObject.Close()
                    Next

                    'Deletes linkedtxnret child
                    For Each _tempAppliedToTxnRet As AppliedToTxnRet In _tempARRefundCreditCard.appliedToTxnRetList
                        ' linkedtxnret rows go first, while the in-memory applied-to list still
                        ' holds the IDs that key them.
                        DeleteChildRecordFromDB("linkedtxnret", _tempAppliedToTxnRet.TxnID)
                    Next

                    'Deletes appliedToTxnRetList from database
                    DeleteChildRecordFromDB("appliedtotxnret", _tempARRefundCreditCard.TxnID)

                    'Deletes ARRefundCreditCard from database
                    DeleteTxnRecordFromDB(TableNameDB, _tempTxnDeletedRet.TxnID, IsDeleted)
                    If IsDeleted = True Then
                        glog.LogEntry(gInfo, _tempTxnDeletedRet.PrintData, "TxnDeleted", False)
                    End If

                Next
            End If
        Catch ex As Exception
            ' Closes a reader left open by the failing step so the shared field is free for later
            ' queries.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()

            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB ARRefundCreditCard table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "", Nothing)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Sends pending database changes to QuickBooks. Add rows are loaded first and delete rows
    ''' appended after, so adds are processed before deletes. mTempInt is the record's 1-based
    ''' position in that list and is passed to AddRecords.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ARRefundCreditCard table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. ARRefundCreditCard table.")
            gRecordSent = 0
            Dim mTempInt As Integer = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            aRRefundCreditCardListToUpd = New List(Of ARRefundCreditCard)
            ' A Nothing reader skips loading; the same check guards the delete query below.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If dataReaderObject IsNot Nothing Then
                Dim Temp As ARRefundCreditCard
                While dataReaderObject.Read
                    Temp = New ARRefundCreditCard
                    Temp.SetDataFromDB(dataReaderObject)
                    aRRefundCreditCardListToUpd.Add(Temp)
                End While
                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim Temp As ARRefundCreditCard
                While dataReaderObject.Read
                    Temp = New ARRefundCreditCard
                    Temp.SetDataFromDB(dataReaderObject)
                    aRRefundCreditCardListToUpd.Add(Temp)
                End While
                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '' Get the child elements of each element
            For Each _tempARRefundCreditCard As ARRefundCreditCard In aRRefundCreditCardListToUpd
                'Get the value list of parts associated to each ARRefundCreditCard who updated
                dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", _tempARRefundCreditCard.TxnID)
                Dim _tempAppliedToTxnRet As AppliedToTxnRet
                While dataReaderObject.Read
                    _tempAppliedToTxnRet = New AppliedToTxnRet
                    _tempAppliedToTxnRet.SetDataFromDB(dataReaderObject)
                    _tempARRefundCreditCard.appliedToTxnRetList.Add(_tempAppliedToTxnRet)
                End While
                dataReaderObject.Close()

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next
            RaiseEvent StatusEvent("Database queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Totals used as the denominator of RecordEvent progress, taken from the current
            ' table's delete and insert counts.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount()
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount()

            For Each currentARRefundCreditCard As ARRefundCreditCard In aRRefundCreditCardListToUpd
                ' Per-record Try, so a failing record is logged and the loop moves on. mTempInt is
                ' incremented on both paths so positions stay aligned with the list.
                Try
                    ' gIDKEYUpdating ties any NewError raised for this record to its TxnID.
                    gIDKEYUpdating = currentARRefundCreditCard.TxnID

                    gUserData = currentARRefundCreditCard.UserData

                    '''''''''''''''''''''''''DELETING ARRefundCreditCard''''''''''''''''''''''''''

                    If currentARRefundCreditCard.Operation = "delete" Then
                        DeleteRecords(currentARRefundCreditCard)
                    End If

                    '''''''''''''''''''''''''ADDING ARRefundCreditCard''''''''''''''''''''''''''
                    If currentARRefundCreditCard.Operation = "add" Then
                        AddRecords(currentARRefundCreditCard, mTempInt)
                    End If
                    mTempInt += 1
                Catch ex As Exception
                    mTempInt += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ARRefundCreditCard table. TxnID:" & currentARRefundCreditCard.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For

                End Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' Reached only when every record was handled without cancel; per-record failures do
            ' not stop it.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks ARRefundCreditCard table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one transaction in QuickBooks and records the request and response XML under its
    ''' TxnID. On success it counts and reports progress and, if gRefreshDatabase is set, removes
    ''' the local rows. On failure it logs the error and updates the row through
    ''' SetOperationFieldTxnID.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempARRefundCreditCard As ARRefundCreditCard)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteTxnRecordFromQB(_tempARRefundCreditCard.TxnID, TableNameQB)

            gRequestXmlList.Add(Tuple.Create(_tempARRefundCreditCard.TxnID, gXmlBuilder.GetXmlRequest))
            ' The stored response joins gResponse with gResponseQBError, so error text is kept
            ' beside the reply.
            gResponseXmlList.Add(Tuple.Create(_tempARRefundCreditCard.TxnID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempARRefundCreditCard.TxnID, gMyName, False)
                ' When gRefreshDatabase is False the local rows stay in place after QuickBooks
                ' deletes the transaction.
                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempARRefundCreditCard.TxnID, False)

                    ' The in-memory appliedToTxnRetList filled in UpdateQB keeps the IDs for the
                    ' linkedtxnret deletes, even though their appliedtotxnret rows are deleted
                    ' first.
                    DeleteChildRecordFromDB("appliedtotxnret", _tempARRefundCreditCard.TxnID)
                    For Each _tempAppliedToTxnRet As AppliedToTxnRet In _tempARRefundCreditCard.appliedToTxnRetList
                        DeleteChildRecordFromDB("linkedtxnret", _tempAppliedToTxnRet.TxnID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempARRefundCreditCard.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: ARRefundCreditCard. Record: " & _tempARRefundCreditCard.TxnID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldTxnID(TableNameDB, _tempARRefundCreditCard.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            ' Exceptions stop here, so UpdateQB's per-record Catch does not see them and the loop
            ' continues.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ARRefundCreditCard table. TxnID:" & _tempARRefundCreditCard.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
