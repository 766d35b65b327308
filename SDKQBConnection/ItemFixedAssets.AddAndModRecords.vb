' Pushes one ItemFixedAsset row from the local database to QuickBooks as an add or a modify
' request, then brings the database back in step with QuickBooks. Each step sends through the
' shared gXmlBuilder and reads its outcome into shared globals such as gResponse, gStatusSeverity
' and gStatusMessage, which the following step reads, so the order of build, send and attribute
' parsing matters. After a successful send, each custom field goes out as its own DataExt request
' against the QuickBooks ListID, and the item is queried back so SendResponseToDatabase can store
' the QuickBooks copy. Every request and response is appended to gRequestXmlList and
' gResponseXmlList, and failures go to both the log and NewError.
Imports SDKQBConnection.Module_SDKCore
Imports Enumerations

Partial Public Class ItemFixedAssets
#Region "Member Declarations"
#End Region
#Region "Comunication functions to QB"
    ''' <summary>
    ''' Adds one item to QuickBooks. Exceptions from any step are caught at the end of the method,
    ''' so a failure on one item is logged and does not stop the caller.
    ''' </summary>
    Private Sub AddRecords(_tempItemFixedAsset As ItemFixedAsset, _requestID As Integer)
        Dim tempListID As String = ""
        Dim checkErrors As String
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' The cancel flag is read once per record, before anything is sent, so a cancel stops
            ' the next item rather than the one already in flight.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            checkErrors = ""
            ' An empty string from the pre-send check means the item passed; any other text is the
            ' error list and skips the send entirely.
            checkErrors = _tempItemFixedAsset.CheckBeforeSend_AddRq
            If checkErrors = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq ends the method before the footer is
                ' written or anything is sent, with nothing recorded in the request and response
                ' lists.
                If _tempItemFixedAsset.BuildXml_AddRq <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)
                ' A QuickBooks error text takes priority over the status severity as the operation
                ' result.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The add request and its response are keyed by the local ListID, because the
                ' ListID assigned by QuickBooks is only known after the response is parsed.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemFixedAsset.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemFixedAsset.ListID, gResponse))
                ' Success needs both a non-error severity and a non-empty response. Both sides of
                ' And are always evaluated, which is harmless here because both are plain string
                ' comparisons.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    itemFixedAssetList = New List(Of ItemFixedAsset)
                    WalkItemFixedAssetQueryRs(itemFixedAssetList, gResponse, True, False)
                    ' The new ListID is taken from the first parsed record in the response, and
                    ' every later request for this item uses it.
                    tempListID = itemFixedAssetList.First.ListID
                    CustomFieldsListMaker(_tempItemFixedAsset.CustomField1, _tempItemFixedAsset.CustomField2, _tempItemFixedAsset.CustomField3, _tempItemFixedAsset.CustomField4, _tempItemFixedAsset.CustomField5, _tempItemFixedAsset.CustomField6, _tempItemFixedAsset.CustomField7, _tempItemFixedAsset.CustomField8, _tempItemFixedAsset.CustomField9, _tempItemFixedAsset.CustomField10, _tempItemFixedAsset.CustomField11, _tempItemFixedAsset.CustomField12, _tempItemFixedAsset.CustomField13, _tempItemFixedAsset.CustomField14, _tempItemFixedAsset.CustomField15)
                    ' Custom-field request IDs start at 0 for each item, independently of
                    ' _requestID. The counter advances only after a request is sent or throws.
                    ' When BuildDataExtMod returns False, nothing is sent and the same ID is used
                    ' for the next field.
                    Dim RequestID_AddCustomField As Integer = 0
                    For Each customfieldvar In gCustomFieldList
                        Try
                            BuildXmlTableHeaderModRq("DataExt", RequestID_AddCustomField)
                            If BuildDataExtMod(customfieldvar, "Item", tempListID) = True Then
                                BuildXmlTableFooterModRq("DataExt")
                                gResponse = gXmlBuilder.NewSendRequest
                                GetAttributesFromModRs("DataExt")
                                If gStatusSeverity = "Error" Then
                                    ' A failed field is logged but does not change
                                    ' gOperationResult or stop the remaining fields.
                                    NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customfieldvar, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: ItemFixedAsset. " & gStatusMessage & ". Custom Field: " & customfieldvar, gMyName)
                                End If
                                ' The custom-field entries are keyed by the new QuickBooks ListID,
                                ' unlike the add entries above, which use the local ListID.
                                gRequestXmlList.Add(Tuple.Create(Of String, String)(tempListID, gXmlBuilder.GetXmlRequest))
                                gResponseXmlList.Add(Tuple.Create(Of String, String)(tempListID, gResponse & gResponseQBError))
                                RequestID_AddCustomField += 1
                            End If
                        Catch ex As Exception
                            ' Catching per field lets the loop go on to the next custom field
                            ' after an exception.
                            NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & customfieldvar, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: ItemFixedAsset. " & ex.Message & ". Custom Field: " & customfieldvar, gMyName)
                            RequestID_AddCustomField += 1
                        End Try
                    Next

                    If gRefreshDatabase = True Then
                        ' The custom-field loop overwrote gResponse and the status globals. This
                        ' query by the new ListID resets them before the success test below.
                        SendRequestToQB_ListID(TableNameQB, qbTableName.ItemFixedAsset, tempListID)
                        GetAttributes(TableNameQB)
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            itemFixedAssetList = New List(Of ItemFixedAsset)
                            WalkItemFixedAssetQueryRs(itemFixedAssetList, gResponse, False, False)
                            ' gUserData is copied onto the refreshed record so the database write
                            ' keeps it.
                            itemFixedAssetList.First().UserData = gUserData
                            ' The row is deleted under its local ListID because the refreshed row
                            ' written next carries the ListID returned by QuickBooks.
                            DeleteListRecordFromDB(TableNameDB, _tempItemFixedAsset.ListID)
                            RaiseEvent StatusEvent("Record deleted on the database...")
                            SendResponseToDatabase(itemFixedAssetList)
                            ' A successful refresh overrides the severity or error text stored
                            ' earlier with "Added".
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, itemFixedAssetList.First().ListID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' This message gets an extra warning, and it is still logged and
                            ' recorded as an error below.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "ItemFixedAsset is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                            End If
                            glog.LogEntry(gError, "Error Populating  ItemFixedAsset   Table. " & gStatusMessage, gMyName)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                            ' The item is in QuickBooks now; the row kept under the local ListID is
                            ' marked so that it is not added again.
                            SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                        End If
                    Else
                        ' Without a refresh, the local row and its operation field are left
                        ' untouched, and gOperationResult keeps the value set from the add
                        ' response.
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemFixedAsset. " & gStatusMessage, gMyName)
                    ' The row is marked under its local ListID even when the add failed.
                    SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' When validation fails, an empty request is recorded with the check errors as its
                ' response, so the lists still hold one entry for this item.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemFixedAsset.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemFixedAsset.ListID, checkErrors))
                glog.LogEntry(gError, "ItemFixedAsset table. ListID: " + _tempItemFixedAsset.ListID + ". Error . " + checkErrors, gMyName)
                NewError(TableNameQB, "AddRecords", checkErrors, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemFixedAsset table. ListID:" & _tempItemFixedAsset.ListID & ". " + ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Modifies one existing item in QuickBooks, following the same path as AddRecords. It also
    ''' handles one status code by retrying, and it always queries the item back, even when the
    ''' database is not refreshed.
    ''' </summary>
    Private Sub ModRecords(_tempItemFixedAsset As ItemFixedAsset, _requestID As Integer)
        Dim tempListID As String = ""
        Dim checkErrors As String
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            checkErrors = ""
            checkErrors = _tempItemFixedAsset.CheckBeforeSend_ModRq
            If checkErrors = "" Then
                ' When a response has status code "3200", the EditSequence is read from that
                ' response, copied onto the item, and the request is rebuilt and sent again. Any
                ' other code ends the loop. The request and response lists therefore record only
                ' the last attempt.
                While True
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A non-empty build result leaves the method from inside the loop, before
                    ' anything is recorded for this item.
                    If _tempItemFixedAsset.BuildXml_ModRq <> "" Then
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode = "3200" Then
                        Dim datacolparsing As New List(Of ItemFixedAsset)
                        WalkItemFixedAssetQueryRs(datacolparsing, gResponse, False, True)
                        _tempItemFixedAsset.EditSequence = datacolparsing.First().EditSequence
                    Else
                        Exit While
                    End If
                End While
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemFixedAsset.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemFixedAsset.ListID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    itemFixedAssetList = New List(Of ItemFixedAsset)
                    ' The record is parsed with the same flags as the EditSequence read in the
                    ' loop, and its ListID is the one used for the custom fields and the query
                    ' below.
                    WalkItemFixedAssetQueryRs(itemFixedAssetList, gResponse, False, True)
                    tempListID = itemFixedAssetList.First.ListID
                    CustomFieldsListMaker(_tempItemFixedAsset.CustomField1, _tempItemFixedAsset.CustomField2, _tempItemFixedAsset.CustomField3, _tempItemFixedAsset.CustomField4, _tempItemFixedAsset.CustomField5, _tempItemFixedAsset.CustomField6, _tempItemFixedAsset.CustomField7, _tempItemFixedAsset.CustomField8, _tempItemFixedAsset.CustomField9, _tempItemFixedAsset.CustomField10, _tempItemFixedAsset.CustomField11, _tempItemFixedAsset.CustomField12, _tempItemFixedAsset.CustomField13, _tempItemFixedAsset.CustomField14, _tempItemFixedAsset.CustomField15)
                    Dim RequestID_AddCustomField As Integer = 0
                    For Each customfieldvar In gCustomFieldList
                        Try
                            BuildXmlTableHeaderModRq("DataExt", RequestID_AddCustomField)
                            If BuildDataExtMod(customfieldvar, "Item", tempListID) = True Then
                                BuildXmlTableFooterModRq("DataExt")
                                gResponse = gXmlBuilder.NewSendRequest
                                GetAttributesFromModRs("DataExt")
                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customfieldvar, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: ItemFixedAsset. " & gStatusMessage & ". Custom Field: " & customfieldvar, gMyName)
                                End If
                                gRequestXmlList.Add(Tuple.Create(Of String, String)(tempListID, gXmlBuilder.GetXmlRequest))
                                gResponseXmlList.Add(Tuple.Create(Of String, String)(tempListID, gResponse & gResponseQBError))
                                RequestID_AddCustomField += 1
                            End If
                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & customfieldvar, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: ItemFixedAsset. " & ex.Message & ". Custom Field: " & customfieldvar, gMyName)
                            RequestID_AddCustomField += 1
                        End Try
                    Next

                    ' This query runs whether or not gRefreshDatabase is set. Its result decides
                    ' whether the operation counts as "Updated".
                    SendRequestToQB_ListID(TableNameQB, qbTableName.ItemFixedAsset, tempListID)
                    GetAttributes(TableNameQB)
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        ' gOperationResult becomes "Updated" only when the query back succeeds,
                        ' even though the modify itself already succeeded.
                        gOperationResult = "Updated"
                        If gRefreshDatabase = True Then
                            itemFixedAssetList = New List(Of ItemFixedAsset)
                            WalkItemFixedAssetQueryRs(itemFixedAssetList, gResponse, False, False)
                            itemFixedAssetList.First().UserData = gUserData
                            ' Unlike AddRecords, no row is deleted first, and the operation field
                            ' is set under the ListID from the QuickBooks response.
                            SendResponseToDatabase(itemFixedAssetList)
                            SetOperationFieldListID(TableNameDB, tempListID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                        End If
                        ' A second pair of entries is appended after the query. It holds whatever
                        ' gXmlBuilder and gResponse contain at this point.
                        gRequestXmlList.Add(Tuple.Create(Of String, String)(tempListID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(Of String, String)(tempListID, gResponse & gResponseQBError))
                    Else
                        ' When the query fails, the row's operation field is not set, and
                        ' gOperationResult keeps the value taken from the modify response.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "ItemFixedAsset is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database ItemFixedAsset Table. " & gStatusMessage, gMyName)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemFixedAsset. " & gStatusMessage, gMyName)
                    ' The row is marked under its local ListID even when the modify failed.
                    SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemFixedAsset.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemFixedAsset.ListID, checkErrors))
                glog.LogEntry(gError, "ItemFixedAsset table. ListID: " + _tempItemFixedAsset.ListID + ". Error . " + checkErrors, gMyName)
                NewError(TableNameQB, "ModRecords", checkErrors, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemFixedAsset table. ListID:" & _tempItemFixedAsset.ListID & ". " + ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

#Region "Database Insert"
    ''' <summary>
    ''' Writes parsed records to the database engine chosen in gDatabaseSchema. Azure uses the SQL
    ''' Server path. For any DbType not listed, the Select Case does nothing and no error is raised.
    ''' Exceptions from the writers are logged and recorded here, so callers such as AddRecords go
    ''' on to set the operation field regardless.
    ''' </summary>
    Private Sub SendResponseToDatabase(_itemFixedAssetList As List(Of ItemFixedAsset))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_itemFixedAssetList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_itemFixedAssetList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_itemFixedAssetList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_itemFixedAssetList)
                Case DatabaseType.Oracle
                    OraclePopulate(_itemFixedAssetList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ItemFixedAsset Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region
End Class
