' Keeps the fixed-asset item list in step between QuickBooks and the database, in both directions.
' PopulateBlock loads the whole list in iterator blocks, RefreshFromQB first clears rows
' QuickBooks reports as deleted and then stores changed records, and UpdateQB reads pending rows
' from the database and sends deletes, adds and mods to QuickBooks. The methods share global
' state: the query helpers leave their results in gResponse, gStatusCode, gStatusMessage,
' gRetCount, gIteratorRemainingCount and gIteratorID, and gCancel is checked between steps. Each
' of the three returns False on cancel, on a failed request or on a caught exception, which is
' logged and recorded through NewError.
Imports Enumerations
Imports System.Runtime.InteropServices
Partial Public Class ItemFixedAssets

    ''' <summary>
    ''' Fetches the first block, prepares the table, then keeps fetching and sending blocks until
    ''' the running count reaches the total taken from the first reply. For example, with blocks of
    ''' 100 and a first reply of 100 returned plus 250 remaining, the total is 350 and mRecordCount
    ''' goes 100, 200, 300, 350, so the loop runs three times.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try

            glogDB.LogEntry(gInfo, "ItemFixedAsset table. pullPreviousReq: " & gPullPreviousRequests.ToString, gMyName, False)

            gRecordSent = 0
            mRecordCount = 0
            itemFixedAssetList = New List(Of ItemFixedAsset)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'First query to get the iteratorid as we will use it later
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemFixedAsset, True, "")
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Parses the reply now held in the shared response into the fresh list.
            WalkItemFixedAssetQueryRs(itemFixedAssetList, "", False, False)

            RaiseEvent StatusEvent("Sending records to database")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is cleared only once the first reply is known good.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            ' The connection is opened only after the first reply has been checked, so a bad reply
            ' leaves the table untouched.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemFixedAsset Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' In "del" mode the table is cleared before any block is written, either by rebuilding
            ' it or by deleting every row.
            If gAppendData = "del" And gCreateTablesFromScratch = True Then

                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            ' AppendStartQuery comes before the first block is sent, and the matching
            ' AppendEndQuery runs only after the loop.
            AppendStartQuery(TableNameDB)
            SendResponseToDatabase(itemFixedAssetList)

            ' The total is fixed once, from the first reply. A count that is not a number makes
            ' Integer.Parse throw, and the outer Catch returns False.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)

            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' Each pass adds that reply's returned count, so the loop ends once the counts
            ' together reach the total.
            While mRecordCount < gtotalRecord

                ' A new list per block, so each block is sent only once.
                itemFixedAssetList = New List(Of ItemFixedAsset)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.ItemFixedAsset, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Counted before the block is parsed, unlike the first block, whose count is added
                ' after it is sent. The order doesn't change the loop test.
                mRecordCount += Integer.Parse(gRetCount)

                WalkItemFixedAssetQueryRs(itemFixedAssetList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(itemFixedAssetList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While

            ' A cancel during the last block returns without AppendEndQuery.
            If gCancel Then Return False
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemFixedAsset  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlock", ex.Message, "", Nothing)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Handles deletions first, then sends the refresh request and stores whatever QuickBooks
    ''' returns. Status "0" is the only path that returns True. "No matching object" means nothing
    ''' has changed since the last run, but it also returns False, so callers see the same result as
    ''' for a failure.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing ItemFixedAsset Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ItemFixedAsset Table.")


            gRecordSent = 0

            itemFixedAssetList = New List(Of ItemFixedAsset)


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

            ' Deleted entries are removed before the refresh request, and errors in that step are
            ' logged there without stopping the refresh.
            HandlesDeletedListFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.ItemFixedAsset)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response means no reply came back. Only gStatusMessage is logged, because
            ' there is nothing to parse.
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemFixedAsset: " & gStatusMessage, gMyName, False)
                Return False
            End If


            ' Sets gStatusCode and gStatusMessage from the reply, and the branches below rely on
            ' them.
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then

                'Successful request

                TraceRefreshSave(TableNameQB)
                WalkItemFixedAssetQueryRs(itemFixedAssetList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Here the total is the number of parsed records, not returned plus remaining as
                ' in PopulateBlock.
                gtotalRecord = itemFixedAssetList.Count
                gRecordSent = 0
                ' mRefreshing is True only for the duration of this send.
                mRefreshing = True
                SendResponseToDatabase(itemFixedAssetList)
                mRefreshing = False

                If gCancel Then Return False
                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

                ' This message marks an empty result, not an error, so it is logged at info level.
                glog.LogEntry(gInfo, "ItemFixedAsset table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False

            ElseIf gStatusMessage = "ItemFixedAsset table. A query request did not find a matching object in QuickBooks" Then

                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False

            Else

                glog.LogEntry(gError, "Error Refreshing ItemFixedAsset table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemFixedAsset table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshFromQB", ex.Message, "", Nothing)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Asks QuickBooks for deleted ListIDs of this type and removes each one from both the shared
    ''' "items" table and this table. Only the second delete's flag decides whether the entry is
    ''' logged. Exceptions are logged and swallowed, so RefreshFromQB goes on.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            Dim _BRetVal As Boolean

            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.ItemFixedAsset)
            GetAttributesListDeleted()

            ' A status other than "0" skips the deletes without logging anything.
            If gStatusCode = "0" Then
                'Successful request
                WalkListDeletedRetQueryRs()

                _BRetVal = False
                For Each _tempListDeleted As ListDeletedRet In gListDeletedRetList
                    DeleteListRecordFromDB("items", _tempListDeleted.ListID, False)
                    DeleteListRecordFromDB(TableNameDB, _tempListDeleted.ListID, _BRetVal)
                    If _BRetVal Then glog.LogEntry(gInfo, _tempListDeleted.PrintData, "ListDeleted", False)
                Next

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemFixedAsset table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Gathers pending rows into one list in a fixed order: updates, then adds, then deletes, each
    ''' read with its own data reader. It then runs each row's operation. A failure on one row is
    ''' logged and the loop moves to the next, so only a cancel or an exception outside the loop
    ''' returns False.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemFixedAsset table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemFixedAsset table.")

            gRecordSent = 0
            ' Request IDs start at 1 and go up once per row, whatever its operation.
            Dim _iRequestid As Integer = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            itemFixedAssetListToUpd = New List(Of ItemFixedAsset)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Getting the Records to Update by tablename
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                While dataReaderObject.Read
                    Dim lItemFixedAsset = New ItemFixedAsset
                    lItemFixedAsset.SetDataFromDB(dataReaderObject)
                    itemFixedAssetListToUpd.Add(lItemFixedAsset)
                End While
                ' Each reader is closed before the next is opened, because they share the
                ' dataReaderObject field.
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                While dataReaderObject.Read
                    Dim lItemFixedAsset = New ItemFixedAsset
                    lItemFixedAsset.SetDataFromDB(dataReaderObject)
                    itemFixedAssetListToUpd.Add(lItemFixedAsset)
                End While
                dataReaderObject.Close()
            End If

            'Getting the Records to Delete by tablename
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                While dataReaderObject.Read
                    Dim lItemFixedAsset = New ItemFixedAsset
                    lItemFixedAsset.SetDataFromDB(dataReaderObject)
                    itemFixedAssetListToUpd.Add(lItemFixedAsset)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Progress totals come from the table entry for gCurrentTableNameDB and feed the
            ' RecordEvent counters.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            For Each _tempItemFixedAsset As ItemFixedAsset In itemFixedAssetListToUpd
                Try
                    ' Set before each operation so the helpers and NewError can see which record
                    ' is being worked on.
                    gIDKEYUpdating = _tempItemFixedAsset.ListID
                    gUserData = _tempItemFixedAsset.UserData

                    ' Operation is compared with the exact lowercase strings, so a row with any
                    ' other value is skipped, but its request ID is still used.
                    If _tempItemFixedAsset.Operation = "delete" Then
                        DeleteRecords(_tempItemFixedAsset)
                    End If

                    If _tempItemFixedAsset.Operation = "add" Then
                        AddRecords(_tempItemFixedAsset, _iRequestid)
                    End If

                    If _tempItemFixedAsset.Operation = "update" Then
                        ModRecords(_tempItemFixedAsset, _iRequestid)
                    End If
                    _iRequestid += 1

                Catch ex As Exception
                    ' Incremented on failure as well, so IDs follow list position. If row 3
                    ' throws, row 4 still gets ID 4.
                    _iRequestid += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemFixedAsset table. ListID:" & _tempItemFixedAsset.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            ' Closes a reader left open when an exception breaks out while records are being read.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks ItemFixedAsset table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Sends one delete to QuickBooks and stores the request and response XML under the ListID. On
    ''' success it counts the delete and, if gRefreshDatabase is set, removes the database row. On
    ''' failure it records the error and calls SetOperationFieldListID for the row.
    ''' </summary>
    Private Sub DeleteRecords(_tempItemFixedAsset As ItemFixedAsset)

        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            DeleteListRecordFromQB(_tempItemFixedAsset.ListID, TableNameQB)

            ' The request and response are read right after the call, before a later request can
            ' overwrite the shared values, so each pair matches this ListID.
            gRequestXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gXmlBuilder.GetXmlRequest))
            ' The response entry adds gResponseQBError to gResponse, so QuickBooks error text is
            ' kept with it.
            gResponseXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemFixedAsset.ListID, gMyName, False)
                ' With gRefreshDatabase off, QuickBooks changes but the database row stays.
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempItemFixedAsset.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemFixedAsset.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: ItemFixedAsset. Record: " & _tempItemFixedAsset.ListID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. " & "ItemFixedAsset table. ListID:" & _tempItemFixedAsset.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)

        End Try

    End Sub

End Class
