' Sends pending local purchase order changes to QuickBooks and, when gRefreshDatabase is set,
' brings the local tables back in line with QuickBooks. UpdateQB collects the rows flagged for
' update, add and delete into one list and loads each order's line rows. It then sends each order,
' by its Operation value, to DeleteRecords, AddRecords or ModRecords. These methods share
' module-level state rather than passing values: gResponse, gStatusSeverity, gStatusCode,
' gStatusMessage and gResponseQBError are set by each send and read straight after it. Each
' request is built as header, body and footer before NewSendRequest, and every request and
' response pair is appended to gRequestXmlList and gResponseXmlList under the order's TxnID.
Imports System.Data.SqlClient
Imports System.IO
Imports Enumerations
Imports SDKDatabase

Partial Public Class PurchaseOrders

#Region "Variables"

#End Region

    ''' <summary>
    ''' Returns False only on cancel or on an exception outside the per-record loop. A failure on
    ''' one order is logged and recorded with NewError, and the loop moves on to the next order.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. PurchaseOrder table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. PurchaseOrder table.")
            gRecordSent = 0
            ' Request IDs start at 1 and go up once per order whether it succeeds, fails or
            ' matches no operation. For example, the third order gets ID 3 even if the second one
            ' threw.
            Dim _updateRequestID As Integer = 1

            ' Both lists are rebuilt on each run, so they hold only the pairs added by this pass.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            ' All three readers feed the same list, so updates come first, then adds, then
            ' deletes, and the orders are processed in that sequence. Only each record's Operation
            ' value tells them apart later.
            purchaseOrderListToUpd = New List(Of PurchaseOrder)
            ' dataReaderObject is a shared field reused by every query, so each reader is closed
            ' before the next one is opened. A Nothing result is treated as no rows.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _tempPurchaseOrder As New PurchaseOrder

                    _tempPurchaseOrder.SetDataFromDB(dataReaderObject)
                    purchaseOrderListToUpd.Add(_tempPurchaseOrder)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _tempPurchaseOrder As New PurchaseOrder

                    _tempPurchaseOrder.SetDataFromDB(dataReaderObject)
                    purchaseOrderListToUpd.Add(_tempPurchaseOrder)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _tempPurchaseOrder As New PurchaseOrder

                    _tempPurchaseOrder.SetDataFromDB(dataReaderObject)
                    purchaseOrderListToUpd.Add(_tempPurchaseOrder)
                End While
                dataReaderObject.Close()
            End If


            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Attaches each order's purchaseorderlineret child rows, looked up by the order's
            ' TxnID, before anything is sent.
            For Each _tempPurchaseOrder As PurchaseOrder In purchaseOrderListToUpd

                Dim _purchaseOrderLineRet As PurchaseOrderLineRet
                dataReaderObject = GetDataRecordsByTableChildName("purchaseorderlineret", _tempPurchaseOrder.TxnID)
                While dataReaderObject.Read
                    _purchaseOrderLineRet = New PurchaseOrderLineRet
                    _purchaseOrderLineRet.SetDataFromDB(dataReaderObject)
                    _tempPurchaseOrder.purchaseOrderLineRetList.Add(_purchaseOrderLineRet)
                End While
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' The table's delete, insert and update totals become the denominators that
            ' RecordEvent reports progress against.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            For Each _tempPurchaseOrder As PurchaseOrder In purchaseOrderListToUpd
                Try
                    ' gIDKEYUpdating is read by NewError in the helper methods, and AddRecords
                    ' copies gUserData onto the refreshed record. Both must therefore be set
                    ' before the dispatch.
                    gIDKEYUpdating = _tempPurchaseOrder.TxnID

                    gUserData = _tempPurchaseOrder.UserData

                    ' Operation is compared against exact lowercase strings. A record with any
                    ' other value is sent nowhere but still uses up a request ID.
                    If _tempPurchaseOrder.Operation = "delete" Then
                        DeleteRecords(_tempPurchaseOrder)
                    End If
                    If _tempPurchaseOrder.Operation = "add" Then
                        AddRecords(_tempPurchaseOrder, _updateRequestID)
                    End If
                    If _tempPurchaseOrder.Operation = "update" Then
                        ModRecords(_tempPurchaseOrder, _updateRequestID)
                    End If


                    _updateRequestID += 1

                Catch ex As Exception
                    ' The ID is advanced here too, so an order that threw does not share its ID
                    ' with the next one.
                    _updateRequestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks PurchaseOrder table. TxnID:" & _tempPurchaseOrder.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' Reached only when the loop finishes without a cancel.
            TraceUpdateSave(TableNameQB)

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks PurchaseOrder table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes one order in QuickBooks by TxnID, and success is judged by gStatusCode being "0". On
    ''' success, the local order and its child rows are removed only when gRefreshDatabase is set.
    ''' On failure, the local row is passed to SetOperationFieldTxnID.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempPurchaseOrder As PurchaseOrder)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteTxnRecordFromQB(_tempPurchaseOrder.TxnID, TableNameQB)

            gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempPurchaseOrder.TxnID, gXmlBuilder.GetXmlRequest))

            ' The QuickBooks error text is appended to the raw response so that both appear in the
            ' stored response.
            gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempPurchaseOrder.TxnID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempPurchaseOrder.TxnID, gMyName, False)
                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempPurchaseOrder.TxnID, False)
                    DeleteChildRecordFromDB("linkedtxnret", _tempPurchaseOrder.TxnID)
                    DeleteChildRecordFromDB("purchaseorderlineret", _tempPurchaseOrder.TxnID)
                    DeleteChildRecordFromDB("purchaseorderlinegroupret", _tempPurchaseOrder.TxnID)
                    ' Line rows inside a line group are keyed by the group's TxnLineID rather than
                    ' the order's TxnID, so they need a separate delete for each group.
                    For Each _POLGRet As PurchaseOrderLineGroupRet In _tempPurchaseOrder.purchaseOrderLineGroupRetList
                        DeleteChildRecordFromDB("purchaseorderlineret", _POLGRet.TxnLineID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempPurchaseOrder.TxnID, gMyName, False)


                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else

                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: PurchaseOrder. Record: " & _tempPurchaseOrder.TxnID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. PurchaseOrder table. TxnID:" & _tempPurchaseOrder.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Adds one order to QuickBooks and then writes any custom fields as separate DataExt requests
    ''' against the TxnID that QuickBooks returned. When gRefreshDatabase is set, it re-queries the
    ''' new order and replaces the local rows with it. Validation failures and send failures are
    ''' logged without throwing, while exceptions are caught at the bottom.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempPurchaseOrder As PurchaseOrder, ByVal _requestID As Integer)
        Dim _txnID As String = ""
        Dim _errorMessage As String = ""
        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If


            _txnID = ""
            _errorMessage = ""

            ' An empty message means the order passed the pre-send checks. Otherwise nothing is
            ' sent, and the request list gets an empty request paired with the message as its
            ' response.
            _errorMessage = _tempPurchaseOrder.CheckBeforeSend_AddRq()

            If _errorMessage = "" Then

                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' The order's body is written between the header and the footer, and an empty
                ' return from BuildXml_AddRq is what allows the footer and the send to go ahead.
                If _tempPurchaseOrder.BuildXml_AddRq = "" Then

                    BuildXmlTableFooterAddRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest

                    ' GetAttributesFromAddRs fills the shared status globals from gResponse, and
                    ' the tests below rely on them.
                    GetAttributesFromAddRs(TableNameQB)

                    ' gOperationResult takes the QuickBooks error text when there is any and falls
                    ' back to the status severity otherwise.
                    If Not gResponseQBError = "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempPurchaseOrder.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempPurchaseOrder.TxnID, gResponse))

                    ' Success needs both a severity other than "Error" and a non-empty response.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded += 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                        purchaseOrderList = New List(Of PurchaseOrder)
                        ' The add response is parsed to read the TxnID that QuickBooks assigned.
                        ' First throws if nothing was parsed, and the outer Catch handles that.
                        WalkPurchaseOrderQueryRs(purchaseOrderList, gResponse, True, False)
                        _txnID = purchaseOrderList.First.TxnID

                        ' The fifteen custom field values go through CustomFieldsListMaker, which
                        ' builds gCustomFieldList, and the loop below sends the entries it holds.
                        CustomFieldsListMaker(_tempPurchaseOrder.CustomField1, _tempPurchaseOrder.CustomField2, _tempPurchaseOrder.CustomField3, _tempPurchaseOrder.CustomField4, _tempPurchaseOrder.CustomField5, _tempPurchaseOrder.CustomField6, _tempPurchaseOrder.CustomField7, _tempPurchaseOrder.CustomField8, _tempPurchaseOrder.CustomField9, _tempPurchaseOrder.CustomField10,
                                                 _tempPurchaseOrder.CustomField11, _tempPurchaseOrder.CustomField12, _tempPurchaseOrder.CustomField13, _tempPurchaseOrder.CustomField14, _tempPurchaseOrder.CustomField15)

                        ' DataExt request IDs restart at 1 for each order and count up once per
                        ' custom field, independent of _requestID.
                        Dim _requestIDCustomField = 0


                        For Each _customFieldtemp As String In gCustomFieldList
                            ' A per-field Try keeps one failing custom field from stopping the
                            ' remaining fields or the database refresh.
                            Try
                                _requestIDCustomField += 1
                                BuildXmlTableHeaderModRq("DataExt", _requestIDCustomField)
                                ' The header has already been written, but the footer and the send
                                ' happen only when BuildDataExtMod returns True.
                                If BuildDataExtMod(_customFieldtemp, _requestIDCustomField, "", "", "", TableNameQB, _txnID, "") Then
                                    BuildXmlTableFooterModRq("DataExt")

                                    gResponse = gXmlBuilder.NewSendRequest

                                    GetAttributesFromModRs("DataExt")

                                    ' A field error is recorded, and its request and response are
                                    ' still stored below.
                                    If gStatusSeverity = "Error" Then
                                        NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _customFieldtemp, gIDKEYUpdating, Nothing)
                                        glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & gStatusMessage & ". Custom Field: " & _customFieldtemp, gMyName, False)
                                    End If

                                    gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_txnID, gXmlBuilder.GetXmlRequest))
                                    gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_txnID, gResponse & gResponseQBError))
                                End If
                            Catch ex As Exception
                                NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & _customFieldtemp, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & ex.Message & ". Custom Field: " & _customFieldtemp, gMyName, False)
                            End Try
                        Next

                        If gRefreshDatabase Then

                            ' Queries the newly added order by its QuickBooks TxnID, so the local
                            ' copy reflects what QuickBooks actually holds.
                            SendRequestToQB_TxnID(TableNameQB, qbTableName.PurchaseOrder, _txnID)

                            GetAttributes(TableNameQB)

                            If gStatusSeverity <> "Error" And gResponse <> "" Then
                                purchaseOrderList = New List(Of PurchaseOrder)
                                WalkPurchaseOrderQueryRs(purchaseOrderList, gResponse, False, False)
                                ' The refreshed record takes the local gUserData so that the value
                                ' survives the rewrite.
                                purchaseOrderList.First.UserData = gUserData
                                ' The local row under the TxnID used before the add is removed only
                                ' once the refresh has returned the record to write back under the
                                ' TxnID QuickBooks returned.
                                DeleteTxnRecordFromDB(TableNameDB, _tempPurchaseOrder.TxnID, False)
                                ' The child rows are removed under the old local TxnID, including
                                ' group lines keyed by TxnLineID, before the refreshed order is
                                ' written.
                                DeleteChildRecordFromDB("linkedtxnret", _tempPurchaseOrder.TxnID)
                                DeleteChildRecordFromDB("purchaseorderlineret", _tempPurchaseOrder.TxnID)
                                DeleteChildRecordFromDB("purchaseorderlinegroupret", _tempPurchaseOrder.TxnID)
                                For Each _POLGRet As PurchaseOrderLineGroupRet In _tempPurchaseOrder.purchaseOrderLineGroupRetList
                                    DeleteChildRecordFromDB("purchaseorderlineret", _POLGRet.TxnLineID)
                                Next
                                RaiseEvent StatusEvent("Record deleted on the database...")
                                ' Writes the refreshed order and its children, then marks the row
                                ' stored under the new TxnID.
                                SendResponseToDatabase(purchaseOrderList)
                                gOperationResult = "Added"
                                SetOperationFieldTxnID(TableNameDB, purchaseOrderList.First.TxnID)
                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else
                                ' This specific message adds a warning, and the error entry below
                                ' is logged in every case.
                                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                    glog.LogEntry(gWarning, "PurchaseOrder is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                                End If
                                glog.LogEntry(gError, "Error Populating  PurchaseOrder   Table. " & gStatusMessage, gMyName, False)
                                NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating, Nothing)
                                ' The order is in QuickBooks now; the row kept under the local TxnID
                                ' is marked so that it is not added again.
                                SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                            End If
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If

                    Else
                        ' A failed add leaves the local row in place under its own TxnID and
                        ' passes it to SetOperationFieldTxnID.
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, "Error adding record. Table: PurchaseOrder. " & gStatusMessage, gMyName, False)
                        SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If

                End If

            Else
                ' The stored pair has an empty request, because nothing was built or sent, and the
                ' validation message stands as the response.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempPurchaseOrder.TxnID, ""))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempPurchaseOrder.TxnID, _errorMessage))
                glog.LogEntry(gError, "PurchaseOrder table. TxnID: " & _tempPurchaseOrder.TxnID & ". Error . " & _errorMessage, gMyName, False)
                NewError(TableNameQB, "AddRecords", _errorMessage, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. PurchaseOrder table. TxnID:" & _tempPurchaseOrder.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
