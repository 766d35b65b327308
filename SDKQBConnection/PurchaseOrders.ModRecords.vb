' Modifies one purchase order in QuickBooks from database data and records the outcome in shared
' globals. ModRecords validates the record, builds and sends a modify request, and on an
' EditSequence conflict (status 3200) takes the current EditSequence from the response and
' resends. After a successful modify it sends one DataExt modify request per custom field and
' queries the order back by TxnID. When gRefreshDatabase is set, it passes the result to
' SendResponseToDatabase, which picks a writer by database type. Requests and responses are
' appended to gRequestXmlList and gResponseXmlList keyed by TxnID, and errors go to NewError and
' glog rather than being thrown.
Imports SDKQBConnection.Module_SDKCore
Partial Public Class PurchaseOrders

    ''' <summary>
    ''' The status globals (gResponse, gStatusCode, gStatusSeverity, gStatusMessage,
    ''' gResponseQBError) are filled by GetAttributesFromModRs or GetAttributes and read right
    ''' after, so any call placed between sending and checking changes what the checks see.
    ''' gOperationResult ends as the QuickBooks error text, the severity, or "Updated".
    ''' </summary>
    Private Sub ModRecords(_tempPurchaseOrder As PurchaseOrder, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            ' Cancel is checked only once, on entry; setting it later does not stop the steps
            ' below.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _tempVendorTxnID As String = ""
            ' An empty string from CheckBeforeSend_ModRq means the record passed; any other text
            ' is the error message handled in the outer Else branch.
            Dim _tempResponse As String = ""

            'Chequear antes de enviar al QB
            _tempResponse = _tempPurchaseOrder.CheckBeforeSend_ModRq()
            'si no hay error
            If _tempResponse = "" Then

                'Se envia el request y se obtiene el response
resend:
                ' Header, record body and footer are assembled into gXmlBuilder in this order
                ' before NewSendRequest sends them; a resend after 3200 rebuilds all three with
                ' the new EditSequence.
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_ModRq leaves the method before anything is
                ' sent, logged or added to the XML lists.
                If _tempPurchaseOrder.BuildXml_ModRq() <> "" Then Exit Sub
                BuildXmlTableFooterModRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromModRs(TableNameQB)

                'Deteccion de error
                If gStatusCode = "3200" Then 'EditSequence is not current. The object you are trying to modify has already been modified.
                    ' The 3200 response is parsed as a query response and its first record's
                    ' EditSequence replaces the stale one; control returns to resend each time
                    ' QuickBooks answers 3200.
                    Dim _temppurchaseOrderList = New List(Of PurchaseOrder)
                    WalkPurchaseOrderQueryRs(_temppurchaseOrderList, gResponse, False, True)
                    _tempPurchaseOrder.EditSequence = _temppurchaseOrderList.First.EditSequence
                    GoTo resend
                End If

                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' These entries are added whether the modify succeeded or failed, keyed by the
                ' TxnID from the database record.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempPurchaseOrder.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempPurchaseOrder.TxnID, gResponse))

                ' Success needs both a non-Error severity and a non-empty response; an empty
                ' response takes the failure branch.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' purchaseOrderList is a class-level list replaced here; the TxnID of its
                    ' first record, as returned by QuickBooks, keys the custom-field requests and
                    ' the later query.
                    purchaseOrderList = New List(Of PurchaseOrder)
                    WalkPurchaseOrderQueryRs(purchaseOrderList, gResponse, False, True)
                    _tempVendorTxnID = purchaseOrderList.First.TxnID

                    'Update Txnline ID para customFields
                    CustomFieldsListMaker(_tempPurchaseOrder.CustomField1, _tempPurchaseOrder.CustomField2, _tempPurchaseOrder.CustomField3, _tempPurchaseOrder.CustomField4, _tempPurchaseOrder.CustomField5, _tempPurchaseOrder.CustomField6, _tempPurchaseOrder.CustomField7, _tempPurchaseOrder.CustomField8, _tempPurchaseOrder.CustomField9, _tempPurchaseOrder.CustomField10, _tempPurchaseOrder.CustomField11, _tempPurchaseOrder.CustomField12, _tempPurchaseOrder.CustomField13, _tempPurchaseOrder.CustomField14, _tempPurchaseOrder.CustomField15)
                    ' CustomFieldsListMaker fills gCustomFieldList from the fifteen custom fields,
                    ' and each entry gets its own request ID, so three fields produce DataExt
                    ' requests with IDs 1, 2 and 3.
                    Dim _txnLineIDCount As Integer = 0
                    For Each customFieldItem In gCustomFieldList
                        Try

                            _txnLineIDCount += 1
                            BuildXmlTableHeaderModRq("DataExt", _txnLineIDCount)
                            ' When BuildDataExtMod returns False the field is skipped without
                            ' sending; the counter has already advanced, so the next field still
                            ' gets a distinct ID.
                            If Not BuildDataExtMod(customFieldItem, _txnLineIDCount, "", "", "", TableNameQB, _tempVendorTxnID, "") Then
                                Continue For
                            End If
                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest()
                            GetAttributesFromModRs("DataExt")
                            ' A failing custom field is logged and recorded but neither stops the
                            ' loop nor changes gOperationResult.
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customFieldItem, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & gStatusMessage & ". Custom Field: " & customFieldItem, gMyName, False)
                            End If
                            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVendorTxnID, gXmlBuilder.GetXmlRequest()))
                            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVendorTxnID, gResponse + gResponseQBError))
                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & customFieldItem, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & ex.Message & ". Custom Field: " & customFieldItem, gMyName, False)
                        End Try
                    Next
                    ' GetAttributes refreshes the status globals from this query's response, so
                    ' the check below reflects the query rather than the modify.
                    SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.PurchaseOrder, _tempVendorTxnID)
                    GetAttributes(TableNameQB)
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gOperationResult = "Updated"
                        If gRefreshDatabase = True Then
                            purchaseOrderList = New List(Of PurchaseOrder)
                            ' Only the first record is written, tagged with gUserData;
                            ' SetOperationFieldTxnID then marks the database row by TxnID.
                            WalkPurchaseOrderQueryRs(purchaseOrderList, gResponse, False, False)
                            purchaseOrderList.First.UserData = gUserData
                            SendResponseToDatabase(purchaseOrderList)
                            SetOperationFieldTxnID(TableNameDB, _tempVendorTxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If
                        gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVendorTxnID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVendorTxnID, gResponse + gResponseQBError))
                    Else
                        ' A no-match message adds a warning before the error entry, which is
                        ' logged in every failure case.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "PurchaseOrder is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database PurchaseOrder Table. " & gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    ' On a modify failure the database row is still marked through
                    ' SetOperationFieldTxnID, using the original TxnID.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & gStatusMessage, gMyName, False)

                    SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If

            Else
                ' On a validation failure an empty request and the validation text as response are
                ' stored, so this TxnID still gets a request/response pair.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempPurchaseOrder.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempPurchaseOrder.TxnID, _tempResponse))
                glog.LogEntry(gError, "PurchaseOrder table. TxnID: " & _tempPurchaseOrder.TxnID & ". Error . " & _tempResponse, gMyName, False)
                NewError(TableNameQB, "ModRecords", _tempResponse, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            ' Any exception in the steps above lands here; it is logged with the TxnID and the sub
            ' returns normally.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. PurchaseOrder table. TxnID:" & _tempPurchaseOrder.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)

        End Try

    End Sub

    ''' <summary>
    ''' Sends Response to Database
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _purchaseOrderList As List(Of PurchaseOrder))
        Try
            ' A DbType not listed here writes nothing. Errors are logged and added to the error
            ' list.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_purchaseOrderList)
                ' Azure uses the same writer as SQL Server.
                Case Enumerations.DatabaseType.Azure, Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_purchaseOrderList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_purchaseOrderList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_purchaseOrderList)
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending PurchaseOrder Response to database. " & ex.Message, gMyName, False)
            ' Unlike ModRecords, no record key is passed to NewError here.
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
