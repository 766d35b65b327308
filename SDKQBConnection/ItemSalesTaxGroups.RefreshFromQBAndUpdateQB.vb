' Keeps QuickBooks item sales tax groups and the local database in step in both directions.
' RefreshFromQB first purges local rows for groups that QuickBooks lists as deleted. It then
' queries every group, walks the reply into itemSalesTaxGroupList and writes that list to the
' database. UpdateQB gathers the rows marked for update, add and delete, with their child tax
' references, and sends each one to QuickBooks. Each request call leaves its outcome in shared
' globals (gResponse, gStatusCode, gStatusMessage), so those must be read right after the call
' that set them, and gCancel is checked between stages.
Imports Enumerations
Partial Public Class ItemSalesTaxGroups

    ''' <summary>
    ''' Returns True only when the query status is "0" and the walk and database send finish without
    ''' a cancel. A cancel, an empty reply, a no-match message, any other status or an exception all
    ''' return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing " & TableNameQB & " Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing " & TableNameQB & " Table.")
            gRecordSent = 0

            ' A new list on every call, so records from an earlier refresh are not written again.
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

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

            ' Deletions are applied before the main query. Errors inside it are logged and
            ' swallowed, so the refresh still goes on.
            HandlesDeletedListFromQB()

            'Request Data
            SendRequestToQB_RefreshOperation(ItemSalesTaxGroups.TableNameQB, Enumerations.qbTableName.ItemSalesTaxGroup)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Get Data from XML Response
            If gResponse = "" Then
                ' An empty reply means there is nothing to parse, so only the current status
                ' message is logged.
                glog.LogEntry(gError, TableNameQB & ": " + gStatusMessage, gMyName, False)
                Return False
            Else
                GetAttributes(TableNameQB)
            End If

            ' Only status "0" counts as success. Any other value falls through to the message
            ' comparisons below.
            If gStatusCode = "0" Then

                'Trace file to debug
                TraceRefreshSave(TableNameQB)

                'If no error: start walking
                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, "", False, False)

                'Send Info to database
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total comes from the walked list and the sent counter restarts at zero, so
                ' progress during the database pass runs from 0 to that count.
                gtotalRecord = itemSalesTaxGroupList.Count
                gRecordSent = 0

                ' mRefreshing is True only for the duration of this database send.
                mRefreshing = True
                SendResponseToDatabase(itemSalesTaxGroupList)
                mRefreshing = False

                ' A cancel raised during the send still yields False, even though some rows may
                ' already be written.
                If gCancel Then Return False
                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, TableNameQB & " table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = TableNameQB & " table. " & "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks QuickBooks for deleted groups and removes each one's local rows. Nothing is deleted
    ''' unless the deleted-list status is "0".
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try

            'Send Request
            SendRequestToQB_ListDeletedQuery(TableNameQB, Enumerations.qbTableName.ItemSalesTaxGroup)

            'Get Data from XML Response
            GetAttributesListDeleted()

            'Start Walking
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()

                'Check for List Deleted
                Dim lFirstRecord As Boolean = False

                For Each lListDeletedRet In gListDeletedRetList
                    ' Child rows in itemsalestaxrefret and items are removed by ListID before the
                    ' parent row.
                    DeleteChildRecordFromDB("itemsalestaxrefret", lListDeletedRet.ListID)
                    DeleteChildRecordFromDB("items", lListDeletedRet.ListID)
                    DeleteListRecordFromDB(TableNameDB, lListDeletedRet.ListID, lFirstRecord)
                    If lFirstRecord Then
                        glog.LogEntry(gInfo, lListDeletedRet.PrintData, "ListDeleted", False)
                    End If
                Next
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB " & TableNameQB & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False on a cancel or an outer exception. Failures of single records are logged and
    ''' skipped, so the run still returns True.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. " & TableNameQB & " table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. " & TableNameQB & " table.")
            gRecordSent = 0
            ' Request ID passed to AddRecords and ModRecords. It is raised once per record on both
            ' the success and failure paths, so the third record gets 3 whatever happened to the
            ' first two.
            Dim lXMLBatchFile = 1
            ' Fresh request and response logs for this run. Each handled record appends a pair
            ' keyed by its ListID, and TraceUpdateSave writes them at the end.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            ' Rows to update, add and delete are collected into one list in that order. Each row's
            ' Operation field later picks its handler.
            itemSalesTaxGroupListToUpd = New List(Of ItemSalesTaxGroup)
            'Get Data to update 
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A Nothing reader means there is no data of that kind, so it is skipped.
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempItemSalesTaxGroup = New ItemSalesTaxGroup
                    _tempItemSalesTaxGroup.SetDataFromDB(dataReaderObject)
                    itemSalesTaxGroupListToUpd.Add(_tempItemSalesTaxGroup)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempItemSalesTaxGroup = New ItemSalesTaxGroup
                    _tempItemSalesTaxGroup.SetDataFromDB(dataReaderObject)
                    itemSalesTaxGroupListToUpd.Add(_tempItemSalesTaxGroup)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempItemSalesTaxGroup = New ItemSalesTaxGroup
                    _tempItemSalesTaxGroup.SetDataFromDB(dataReaderObject)
                    itemSalesTaxGroupListToUpd.Add(_tempItemSalesTaxGroup)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            'Get ChildRecords

            For Each _tempItemSalesTaxGroup In itemSalesTaxGroupListToUpd
                ' Each group's child tax references are loaded before any request is built, so the
                ' add and mod XML can include them.
                dataReaderObject = GetDataRecordsByTableChildName("itemsalestaxrefret", _tempItemSalesTaxGroup.ListID)
                Do While dataReaderObject.Read
                    Dim _tempItemSalesTaxRefRet = New ItemSalesTaxRefRet
                    _tempItemSalesTaxRefRet.SetDataFromDB(dataReaderObject)
                    _tempItemSalesTaxGroup.itemSalesTaxRefRetList.Add(_tempItemSalesTaxRefRet)
                Loop
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Totals for progress events are taken from the table entry of gCurrentTableNameDB,
            ' not from the list counts.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            For Each _tempItemSalesTaxGroup In itemSalesTaxGroupListToUpd
                Try
                    ' Set before dispatch because the handlers and NewError read these globals.
                    ' AddRecords copies gUserData onto the refreshed record.
                    gIDKEYUpdating = _tempItemSalesTaxGroup.ListID
                    gUserData = _tempItemSalesTaxGroup.UserData

                    ' Operation is matched exactly against lowercase "delete", "add" and "update".
                    ' Any other value sends nothing, but the record still uses up a request ID.
                    If _tempItemSalesTaxGroup.Operation = "delete" Then
                        DeleteRecords(_tempItemSalesTaxGroup)
                    End If

                    If _tempItemSalesTaxGroup.Operation = "add" Then
                        AddRecords(_tempItemSalesTaxGroup, lXMLBatchFile)
                    End If

                    If _tempItemSalesTaxGroup.Operation = "update" Then
                        ModRecords(_tempItemSalesTaxGroup, lXMLBatchFile)
                    End If
                    lXMLBatchFile = lXMLBatchFile + 1
                Catch ex As Exception
                    lXMLBatchFile = lXMLBatchFile + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks " & TableNameQB & " table. " & "ListID:" & _tempItemSalesTaxGroup.ListID + ". " + ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    ' Skips the cancel check below and moves on to the next record.
                    Continue For
                End Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' The trace is saved only when the loop finishes without a cancel.
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            ' Closes a reader left open by an exception thrown while reading.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks " & TableNameQB & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Deletes one group in QuickBooks by ListID. On success it removes the local rows, but only
    ''' when gRefreshDatabase is set.
    ''' </summary>
    Private Sub DeleteRecords(_tempItemSalesTaxGroup As ItemSalesTaxGroup)

        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteListRecordFromQB(_tempItemSalesTaxGroup.ListID, TableNameQB)

            ' The request and reply are recorded whatever the outcome. The reply is joined with
            ' gResponseQBError so error text is kept.
            gRequestXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, gResponse & gResponseQBError))

            ' Only status "0" counts the deletion and raises progress against gRecordDeleteCount.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " + _tempItemSalesTaxGroup.ListID, gMyName, False)

                'Refresh Database?
                If gRefreshDatabase Then

                    'Delete Parent Record
                    DeleteListRecordFromDB(TableNameDB, _tempItemSalesTaxGroup.ListID, False)

                    'Delete Child Record
                    DeleteChildRecordFromDB("itemsalestaxrefret", _tempItemSalesTaxGroup.ListID)

                    glog.LogEntry(gInfo, "Record deleted on the database: " + _tempItemSalesTaxGroup.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If

            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: " & TableNameQB & ". Record: " & _tempItemSalesTaxGroup.ListID & ". " + gStatusMessage, gMyName, False)
                ' On failure the row's operation field is set through SetOperationFieldListID, and
                ' the error is recorded with gIDKEYUpdating.
                SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. " & TableNameQB & " table. " & "ListID:" & _tempItemSalesTaxGroup.ListID & ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one group to QuickBooks under request ID _requestID. When gRefreshDatabase is set, it
    ''' replaces the local row with the record QuickBooks returns.
    ''' </summary>
    Private Sub AddRecords(_tempItemSalesTaxGroup As ItemSalesTaxGroup, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _tempCheckBeforesendRq As String = ""

            'Add the record
            _tempCheckBeforesendRq = _tempItemSalesTaxGroup.CheckBeforeSend_AddRq()

            If _tempCheckBeforesendRq = "" Then

                'Add the element to the list / AddXMLRequest
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' The body is built between the header above and the footer below. An empty return
                ' means success, while non-empty text is an error, and then no footer is added and
                ' nothing is sent.
                Dim _tempBuildXmlRq As String = _tempItemSalesTaxGroup.BuildXml_AddRq()
                If _tempBuildXmlRq = "" Then

                    BuildXmlTableFooterAddRq(TableNameQB)

                    'Send Request
                    gResponse = gXmlBuilder.NewSendRequest

                    ' The add reply is parsed here, and gStatusSeverity, gStatusMessage and
                    ' gResponseQBError are read right after.
                    GetAttributesFromAddRs(TableNameQB)

                    'Fill gOperationResult
                    If gResponseQBError <> "" Then
                        ' QuickBooks error text takes priority over the severity value.
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    gRequestXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, gResponse))

                    'If error or info severe than update the listID
                    If gStatusSeverity <> "Error" And gResponse <> "" Then

                        gRecordAdded = gRecordAdded + 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                        If gRefreshDatabase Then

                            ' The list is rebuilt from the add reply alone. The True flag tells
                            ' the walker to parse the reply string it is given.
                            Me.itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

                            WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, gResponse, True, False)
                            ' The group is in QuickBooks now; when the reply held no record, the row
                            ' kept under the local ListID is marked so that it is not added again.
                            If itemSalesTaxGroupList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)

                            ' First assumes the response held a record. If the list is empty it
                            ' throws, the outer Catch logs the error and the database rows are kept.
                            itemSalesTaxGroupList.First.UserData = gUserData

                            'Finally Refresh the record from QB to have ListID and Fullname                  
                            DeleteListRecordFromDB(TableNameDB, _tempItemSalesTaxGroup.ListID, False)

                            'Delete Child Records
                            DeleteChildRecordFromDB("itemsalestaxrefret", _tempItemSalesTaxGroup.ListID)

                            RaiseEvent StatusEvent("Record deleted on the database...")

                            SendResponseToDatabase(itemSalesTaxGroupList)

                            gOperationResult = "Added"
                            ' Marks the operation as done using the ListID QuickBooks assigned,
                            ' not the local one.
                            SetOperationFieldListID(TableNameDB, itemSalesTaxGroupList.First.ListID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")

                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If

                    Else
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, "Error adding record. Table: " & TableNameQB & ". " + gStatusMessage, gMyName, False)
                        SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                Else
                    ' When the build fails, the request slot holds whatever the builder holds so
                    ' far and the response slot holds the build error text.
                    gRequestXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, _tempBuildXmlRq))
                    RaiseEvent StatusEvent("Error parsing record from database...")
                End If

            Else
                ' When the pre-send check fails, no request is built, so the request slot is an
                ' empty string and the response slot holds the check message.
                gRequestXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempItemSalesTaxGroup.ListID, _tempCheckBeforesendRq))
                glog.LogEntry(gError, TableNameQB & " table. " & "ListID: " & _tempItemSalesTaxGroup.ListID & ". " & "Error . " + _tempCheckBeforesendRq, gMyName, False)
                NewError(TableNameQB, "AddRecords", _tempCheckBeforesendRq, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. " & TableNameQB & " table. " & "ListID:" & _tempItemSalesTaxGroup.ListID & ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
