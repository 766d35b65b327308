' Pushes pending SalesOrder changes from the local database to QuickBooks and brings the database
' back in line with the results. UpdateQB gathers rows marked for update, add and delete into one
' list and attaches each order's line and line-group rows. It then sends each row, by its
' Operation value, to ModRecords, AddRecords or DeleteRecords. These handlers share global state:
' the request builder gXmlBuilder, the last response and status fields, and the request/response
' pair lists that UpdateQB resets at the start of each run. HandlesDeletedTxnFromQB works the
' other way, removing from the database the orders that QuickBooks reports as deleted, while
' gCancel is polled between steps so a run can stop early.
Imports Enumerations

Partial Public Class SalesOrders

    ''' <summary>
    ''' Reconciles QuickBooks-side deletions into the database, using the status from
    ''' GetAttributesTxnDeleted to decide whether the returned list is walked at all.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()

        Dim gTxnDeletedRet As TxnDeletedRet
        Dim wasDeletedTxnRecordFromDB As Boolean

        Try

            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.SalesOrder)
            GetAttributesTxnDeleted()
            If (gStatusCode = "0") Then
                WalkTxnDeletedRetQueryRs()
                wasDeletedTxnRecordFromDB = False
                ' Child rows go before the header row, all matched on the deleted TxnID, so no
                ' line, line-group or linked-transaction row outlives its order.
                For Each gTxnDeletedRet In gTxnDeletedRetList
                    DeleteChildRecordFromDB("linkedtxnret", gTxnDeletedRet.TxnID)
                    DeleteChildRecordFromDB("salesorderlineret", gTxnDeletedRet.TxnID)
                    DeleteChildRecordFromDB("salesorderlinegroupret", gTxnDeletedRet.TxnID)
                    DeleteTxnRecordFromDB(TableNameDB, gTxnDeletedRet.TxnID, wasDeletedTxnRecordFromDB)
                    ' The info entry is written only when the flag reads True after the header
                    ' delete returns.
                    If (wasDeletedTxnRecordFromDB) Then glog.LogEntry(gInfo, gTxnDeletedRet.PrintData(), "TxnDeleted")
                Next
            End If
        Catch ex As Exception
            ' Any exception abandons the rest of the list, and the error is recorded with an empty
            ' key because it belongs to no single record.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB SalesOrder table. " + ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try

    End Sub
    ''' <summary>
    ''' Returns False on cancel or on a failure outside per-record handling, and True once the loop
    ''' ends and TraceUpdateSave has run. A failure inside one record is logged and the loop moves
    ''' on, so True does not mean every record succeeded.
    ''' </summary>
    Public Function UpdateQB() As Boolean

        Dim gSalesOrder As SalesOrder
        Dim gSalesOrderLineRet As SalesOrderLineRet
        Dim gSalesOrderLineGroupRet As SalesOrderLineGroupRet
        Dim i As Integer

        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. SalesOrder table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. SalesOrder table.")

            ' i is the request ID handed to AddRecords and ModRecords; it tracks the record's
            ' 1-based position in the combined list, so the third row gets 3 even if the first two
            ' were deletes.
            gRecordSent = 0
            i = 1

            ' Fresh lists for each run: the handlers append (TxnID, request) and (TxnID, response)
            ' pairs, and TraceUpdateSave is called once the loop has filled them.
            gResponseXmlList = New List(Of Tuple(Of String, String))()
            gRequestXmlList = New List(Of Tuple(Of String, String))()

            ' Updates, then adds, then deletes are appended in that order, and the dispatch loop
            ' below keeps it; each reader is closed before the next query reuses dataReaderObject.
            salesOrderListToUpd = New List(Of SalesOrder)

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then

                Do While dataReaderObject.Read()
                    gSalesOrder = New SalesOrder()
                    gSalesOrder.SetDataFromDB(dataReaderObject)
                    salesOrderListToUpd.Add(gSalesOrder)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then

                Do While dataReaderObject.Read()
                    gSalesOrder = New SalesOrder()
                    gSalesOrder.SetDataFromDB(dataReaderObject)
                    salesOrderListToUpd.Add(gSalesOrder)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then

                Do While dataReaderObject.Read()
                    gSalesOrder = New SalesOrder()
                    gSalesOrder.SetDataFromDB(dataReaderObject)
                    salesOrderListToUpd.Add(gSalesOrder)
                Loop
                dataReaderObject.Close()
            End If
            ' Cancel is checked after loading, after each order's children and after each
            ' dispatched record; every stop raises CancelEvent and returns False without reaching
            ' TraceUpdateSave.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            For Each gSalesOrder In salesOrderListToUpd
                ' Lines come from salesorderlineret and groups from salesorderlinegroupret, both
                ' matched on the order's TxnID.
                dataReaderObject = GetDataRecordsByTableChildName("salesorderlineret", gSalesOrder.TxnID)
                Do While dataReaderObject.Read()
                    gSalesOrderLineRet = New SalesOrderLineRet()
                    gSalesOrderLineRet.SetDataFromDB(dataReaderObject)
                    gSalesOrder.salesOrderLineRetList.Add(gSalesOrderLineRet)
                Loop
                dataReaderObject.Close()
                dataReaderObject = GetDataRecordsByTableChildName("salesorderlinegroupret", gSalesOrder.TxnID)
                Do While dataReaderObject.Read()
                    gSalesOrderLineGroupRet = New SalesOrderLineGroupRet()
                    gSalesOrderLineGroupRet.SetDataFromDB(dataReaderObject)
                    gSalesOrder.salesOrderLineGroupRetList.Add(gSalesOrderLineGroupRet)
                Loop
                dataReaderObject.Close()
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Progress totals for RecordEvent come from the table list entry for
            ' gCurrentTableNameDB, not from the number of rows just loaded.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            For Each gSalesOrder In salesOrderListToUpd

                Try

                    ' These globals are read inside the handlers: gIDKEYUpdating keys their
                    ' NewError entries, and AddRecords copies gUserData onto the refreshed record.
                    gIDKEYUpdating = gSalesOrder.TxnID
                    gUserData = gSalesOrder.UserData

                    ' Operation must match one of the three lowercase strings exactly; any other
                    ' value leaves the row untouched but still advances i.
                    If gSalesOrder.Operation = "delete" Then
                        DeleteRecords(gSalesOrder)
                    End If

                    If gSalesOrder.Operation = "add" Then
                        AddRecords(gSalesOrder, i)
                    End If

                    If gSalesOrder.Operation = "update" Then
                        ModRecords(gSalesOrder, i)
                    End If

                    i = i + 1

                Catch ex As Exception
                    ' i also advances on failure, so the request ID stays equal to the list
                    ' position.
                    i = i + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks SalesOrder table. TxnID:" + gSalesOrder.TxnID + ". " + ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            ' A failure mid-read would leave the shared reader open, so it is closed here before
            ' logging.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then
                dataReaderObject.Close()
            End If
            glog.LogEntry(gError, "Error Updating QuickBooks SalesOrder table. " + ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends one delete request for the order's TxnID. On status code 0 it counts the delete for
    ''' progress and, when gRefreshDatabase is set, removes the order and its children from the
    ''' database; otherwise the rows stay and their operation field is set through
    ''' SetOperationFieldTxnID.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempSalesOrder As SalesOrder)

        Dim wasDeletedTxnRecordFromDB As Boolean
        Dim gSalesOrderLineGroupRet As SalesOrderLineGroupRet

        Try

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteTxnRecordFromQB(_tempSalesOrder.TxnID, TableNameQB)

            ' The pair is recorded before the status check, so failed deletes appear in the trace
            ' as well, with any QuickBooks error text appended to the response.
            gRequestXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gResponse & gResponseQBError))

            If (gStatusCode = "0") Then

                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " + _tempSalesOrder.TxnID, gMyName)

                ' With gRefreshDatabase off, the QuickBooks delete stands but the local rows
                ' remain.
                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempSalesOrder.TxnID, wasDeletedTxnRecordFromDB)
                    DeleteChildRecordFromDB("linkedtxnret", _tempSalesOrder.TxnID)
                    DeleteChildRecordFromDB("salesorderlineret", _tempSalesOrder.TxnID)
                    DeleteChildRecordFromDB("salesorderlinegroupret", _tempSalesOrder.TxnID)
                    ' Lines inside a group are removed by the group's TxnLineID, since those rows
                    ' are keyed by the group line rather than by the order.
                    For Each gSalesOrderLineGroupRet In _tempSalesOrder.salesOrderLineGroupRetList
                        DeleteChildRecordFromDB("salesorderlineret", gSalesOrderLineGroupRet.TxnLineID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " + _tempSalesOrder.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If

            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: SalesOrder. Record: " + _tempSalesOrder.TxnID + ". " + gStatusMessage, gMyName)
                SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            ' Exceptions are logged here and not rethrown, so UpdateQB's per-record catch never
            ' sees them.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. SalesOrder table. TxnID:" + _tempSalesOrder.TxnID + ". " + ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub
    ''' <summary>
    ''' Validates the order, sends one add request tagged with _requestID, then writes each custom
    ''' field as its own DataExt modify against the TxnID that QuickBooks assigned. When
    ''' gRefreshDatabase is set, the new order is queried back and replaces the local rows that were
    ''' stored under the database's TxnID.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempSalesOrder As SalesOrder, ByVal _requestID As Integer)

        Dim tempTxnID As String = ""
        Dim gSalesOrderLineGroupRet As SalesOrderLineGroupRet

        Dim wasDeletedTxnRecordFromDB As Boolean
        Dim strError As String = ""

        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            tempTxnID = ""
            strError = ""

            ' An empty string means the record passed; any other text is the reason, reported in
            ' the final branch without contacting QuickBooks.
            strError = _tempSalesOrder.CheckBeforeSend_AddRq()

            If strError = "" Then

                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result here ends the method after the header was built but before
                ' anything is sent, logged or recorded.
                If _tempSalesOrder.BuildXml_AddRq() <> "" Then
                    Return
                End If

                BuildXmlTableFooterAddRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest()

                ' gOperationResult takes the QuickBooks error text when there is one, otherwise
                ' the status severity.
                GetAttributesFromAddRs(TableNameQB)
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gResponse))

                ' Success needs both a severity other than Error and a non-empty response; if
                ' either fails, the error branch runs.
                If (gStatusSeverity <> "Error" And gResponse <> "") Then

                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    salesOrderList = New List(Of SalesOrder)
                    WalkSalesOrderQueryRs(salesOrderList, gResponse, True, False)
                    ' The new TxnID is taken from the first order parsed from the add response,
                    ' and the custom-field requests and the refresh query below both use it.
                    tempTxnID = salesOrderList.First.TxnID

                    'Send the custom fields
                    CustomFieldsListMaker(_tempSalesOrder.CustomField1, _tempSalesOrder.CustomField2, _tempSalesOrder.CustomField3, _tempSalesOrder.CustomField4, _tempSalesOrder.CustomField5, _tempSalesOrder.CustomField6, _tempSalesOrder.CustomField7, _tempSalesOrder.CustomField8, _tempSalesOrder.CustomField9, _tempSalesOrder.CustomField10, _tempSalesOrder.CustomField11, _tempSalesOrder.CustomField12, _tempSalesOrder.CustomField13, _tempSalesOrder.CustomField14, _tempSalesOrder.CustomField15)

                    ' The DataExt requests are numbered from 1 for each add, apart from
                    ' _requestID; the counter also advances for fields that BuildDataExtMod
                    ' rejects.
                    Dim i As Integer = 0
                    For Each CustomField As String In gCustomFieldList
                        Try
                            i = i + 1
                            BuildXmlTableHeaderModRq("DataExt", i)
                            If Not BuildDataExtMod(CustomField, i,
                                                  "", "", "", TableNameQB, tempTxnID, "") Then
                                'Skip invalid dataExts and move to the next
                                Continue For
                            End If

                            BuildXmlTableFooterModRq("DataExt")

                            gResponse = gXmlBuilder.NewSendRequest()

                            GetAttributesFromModRs("DataExt")
                            ' A rejected custom field is logged, but the loop goes on because the
                            ' order itself already exists in QuickBooks.
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage + ". Custom Field: " + CustomField, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: SalesOrder. " + gStatusMessage + ". Custom Field: " + CustomField, gMyName)
                            End If

                            gRequestXmlList.Add(Tuple.Create(tempTxnID, gXmlBuilder.GetXmlRequest()))
                            gResponseXmlList.Add(Tuple.Create(tempTxnID, gResponse + gResponseQBError))
                        Catch ex As Exception
                            NewError(TableNameQB, "AddRecords", ex.Message + ". Custom Field: " + CustomField, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: SalesOrder. " + ex.Message + ". Custom Field: " + CustomField, gMyName)
                            'Continue to the next
                        End Try
                    Next

                    If gRefreshDatabase = True Then

                        ' The order is read back by its new TxnID, so the database receives the
                        ' values QuickBooks now holds rather than those that were sent.
                        SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesOrder, tempTxnID)

                        GetAttributes(TableNameQB)

                        If (gStatusSeverity <> "Error" And gResponse <> "") Then

                            salesOrderList = New List(Of SalesOrder)
                            WalkSalesOrderQueryRs(salesOrderList, gResponse, False, False)
                            ' gUserData still holds the source row's UserData, set by UpdateQB
                            ' before this call, so the value survives the delete and re-insert.
                            salesOrderList.First.UserData = gUserData
                            ' The local rows under the database's TxnID are removed only once the
                            ' refresh has returned the record to write back under its new TxnID.
                            DeleteTxnRecordFromDB(TableNameDB, _tempSalesOrder.TxnID, wasDeletedTxnRecordFromDB)
                            DeleteChildRecordFromDB("linkedtxnret", _tempSalesOrder.TxnID)
                            DeleteChildRecordFromDB("salesorderlineret", _tempSalesOrder.TxnID)
                            DeleteChildRecordFromDB("salesorderlinegroupret", _tempSalesOrder.TxnID)
                            For Each gSalesOrderLineGroupRet In _tempSalesOrder.salesOrderLineGroupRetList
                                DeleteChildRecordFromDB("salesorderlineret", gSalesOrderLineGroupRet.TxnLineID)
                            Next
                            RaiseEvent StatusEvent("Record deleted on the database...")
                            SendResponseToDatabase(salesOrderList)
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, salesOrderList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "SalesOrder is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName)
                            End If
                            glog.LogEntry(gError, "Error Populating  SalesOrder   Table. " + gStatusMessage, gMyName)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                            ' The order is in QuickBooks now; the row kept under the local TxnID is
                            ' marked so that it is not added again.
                            SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                        End If
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: SalesOrder. " + gStatusMessage, gMyName)
                    SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else

                ' A blank request paired with the validation text keeps a trace entry for the
                ' record even though nothing was sent.
                gRequestXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, strError))


                glog.LogEntry(gError, "SalesOrder table. TxnID: " + _tempSalesOrder.TxnID + ". Error . " + strError, gMyName)
                NewError(TableNameQB, "AddRecords", strError, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            ' Exceptions stop only this record, because they are logged here and not rethrown to
            ' UpdateQB.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. SalesOrder table. TxnID:" + _tempSalesOrder.TxnID + ". " + ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

End Class
