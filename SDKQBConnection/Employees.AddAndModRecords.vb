' Pushes locally stored employee records to QuickBooks as delete, add or modify requests and, when
' gRefreshDatabase is set, writes the QuickBooks result back into the local database. Each
' operation checks the shared cancel flag, builds an XML request in the shared gXmlBuilder, sends
' it and then branches on shared status globals such as gStatusCode, gStatusSeverity,
' gStatusMessage and gResponse. Request and response pairs are appended, keyed by ListID, to
' gRequestXmlList and gResponseXmlList. Add and modify then send one DataExt modify per custom
' field, query the record again by ListID and pass the parsed list to SendResponseToDatabase,
' which dispatches on the database type. Exceptions are caught inside each method, logged and
' recorded through NewError.
Imports Enumerations
Imports SDKDatabase.SDKConnection
Imports NSMail.Module_MailList

Partial Public Class Employees

    ''' <summary>
    ''' Deletes one employee in QuickBooks by its ListID; success is judged only by gStatusCode
    ''' being "0" after the delete call. On success with refresh enabled, the three child tables are
    ''' cleared for that ListID before the main row is removed.
    ''' </summary>
    Private Sub DeleteRecords(_tempEmployee As Employee)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            '----------------- CANCEL CODE  ------------------
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Module_SDKCore.DeleteListRecordFromQB(_tempEmployee.ListID, TableNameQB)
            ' The request text is taken from gXmlBuilder after the delete call, so it is whatever
            ' that call built. Both pairs are appended whether the delete succeeded or not.
            gRequestXmlList.Add(Tuple.Create(_tempEmployee.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempEmployee.ListID, gResponse & gResponseQBError))
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempEmployee.ListID, gMyName, False)
                If gRefreshDatabase Then
                    DeleteChildRecordFromDB("additionalcontactret", _tempEmployee.ListID)
                    DeleteChildRecordFromDB("additionalnotesret", _tempEmployee.ListID)
                    DeleteChildRecordFromDB("earningsret", _tempEmployee.ListID)
                    DeleteListRecordFromDB(TableNameDB, _tempEmployee.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempEmployee.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                ' On failure the local row is left in place and flagged through
                ' SetOperationFieldListID under its existing ListID.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: Employee. Record: " & _tempEmployee.ListID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Employee table. ListID:" & _tempEmployee.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    Private Sub AddRecords(_tempEmployee As Employee, _requestID As Integer)
        Try
            ' Setting Event
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            '----------------- CANCEL CODE  ------------------
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _createListId As String = ""
            Dim xmlErrorString As String = ""
            ' CheckBeforeSend_AddRq returns an empty string when the record can be sent; any other
            ' text is treated as the error and reported in the final Else branch without
            ' contacting QuickBooks.
            xmlErrorString = _tempEmployee.CheckBeforeSend_AddRq()
            If xmlErrorString = "" Then
                ' Header, body and footer must be written into gXmlBuilder in this order before
                ' NewSendRequest sends the assembled request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq ends the method with nothing sent, logged
                ' or added to the XML lists.
                If Not _tempEmployee.BuildXml_AddRq() = "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult prefers QuickBooks error text when any is present and otherwise
                ' holds the severity string.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempEmployee.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempEmployee.ListID, gResponse & gResponseQBError))
                ' Success needs both a severity other than "Error" and a non-empty response; VB's
                ' And evaluates both sides.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    ' employeeList is not declared in this method, so it is shared with the rest
                    ' of the class; it is replaced with a new list rather than cleared.
                    employeeList = New List(Of Employee)
                    WalkEmployeeQueryRs(employeeList, gResponse, True, False)
                    ' The ListID assigned by QuickBooks is used for the custom fields and the
                    ' refresh. The local rows are deleted under the old ListID only once the
                    ' refresh has returned the record, and the row written then carries the new
                    ' one. An empty response list makes First throw, which lands in the outer Catch.
                    _createListId = employeeList.First.ListID
                    ' ---------------- MODIFY CUSTOM FIELDS
                    CustomFieldsListMaker(_tempEmployee.CustomField1, _tempEmployee.CustomField2, _tempEmployee.CustomField3, _tempEmployee.CustomField4, _tempEmployee.CustomField5, _tempEmployee.CustomField6, _tempEmployee.CustomField7, _tempEmployee.CustomField8, _tempEmployee.CustomField9, _tempEmployee.CustomField10, _tempEmployee.CustomField11, _tempEmployee.CustomField12, _tempEmployee.CustomField13, _tempEmployee.CustomField14, _tempEmployee.CustomField15)
                    ' _tempCount is the request ID for each DataExt header. A field skipped by
                    ' Continue For at the BuildDataExtMod check does not increment it, so if the
                    ' first field is skipped and the second is sent, the second still uses ID 0.
                    Dim _tempCount As Integer = 0
                    ' gCustomFieldList is the global passed through CustomFieldsListMaker just
                    ' above with the fifteen custom field values.
                    For Each _field In gCustomFieldList
                        ' Each field has its own Try, so one failing field is logged and the loop
                        ' moves on; the add already counted stays counted and the refresh below
                        ' still runs.
                        Try
                            BuildXmlTableHeaderModRq("DataExt", _tempCount)
                            If Not BuildDataExtMod(_field, TableNameQB, _createListId, "", "", "", "", "") Then Continue For
                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest
                            GetAttributesFromModRs("DataExt")
                            ' A custom field error is logged and recorded but changes neither
                            ' gOperationResult nor the added counter.
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _field, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, "Error modifying record. Table: Employee. " & gStatusMessage & ". Custom Field: " & _field, gMyName, False)
                            End If
                            ' Custom field traffic is keyed by the ListID QuickBooks returned, not
                            ' by the local ListID of _tempEmployee.
                            gRequestXmlList.Add(Tuple.Create(_createListId, gXmlBuilder.GetXmlRequest))
                            gResponseXmlList.Add(Tuple.Create(_createListId, gResponse & gResponseQBError))
                            _tempCount += 1
                        Catch ex As Exception
                            NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & _field, gIDKEYUpdating, Nothing)
                            glog.LogEntry(gError, "Error modifying record. Table: Employee. " & ex.Message & ". Custom Field: " & _field, gMyName, False)
                            _tempCount += 1
                            Continue For
                        End Try
                    Next
                    If gRefreshDatabase Then
                        ' The record is queried back by its new ListID. GetAttributes runs before
                        ' the status globals are tested again.
                        SendRequestToQB_ListID(TableNameQB, qbTableName.Employee, _createListId)
                        GetAttributes(TableNameQB)
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            employeeList = New List(Of Employee)
                            ' The response is parsed again with different flags than the add
                            ' response; an empty result makes First throw into the outer Catch.
                            WalkEmployeeQueryRs(employeeList, gResponse, False, False)
                            ' gUserData is copied onto the refreshed record before it is written
                            ' to the database.
                            employeeList.First.UserData = gUserData
                            ' The local rows are removed under the old ListID, and
                            ' SendResponseToDatabase then writes the record carrying the
                            ' QuickBooks ListID.
                            DeleteChildRecordFromDB("additionalcontactret", _tempEmployee.ListID)
                            DeleteChildRecordFromDB("additionalnotesret", _tempEmployee.ListID)
                            DeleteChildRecordFromDB("earningsret", _tempEmployee.ListID)
                            DeleteListRecordFromDB(TableNameDB, _tempEmployee.ListID, False)
                            SendResponseToDatabase(employeeList)
                            ' "Added" is set only on this refreshed path; otherwise
                            ' gOperationResult keeps the error text or severity chosen after the
                            ' add response.
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, employeeList.First.ListID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' Only an exact match on this message adds the extra warning; the
                            ' error entry and NewError below are written in every failure case.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "Employee is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Populating  Employee   Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating, Nothing)
                            ' The employee is in QuickBooks now; the row kept under the local ListID
                            ' is marked so that it is not added again.
                            SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                        End If
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    ' The add was rejected or returned nothing, so the local row is flagged under
                    ' its local ListID and no custom field requests are sent.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: Employee. " & gStatusMessage, gMyName, False)
                    SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A validation failure is recorded as an empty request paired with the validation
                ' text; unlike a rejected add, the row is not flagged through
                ' SetOperationFieldListID.
                gRequestXmlList.Add(Tuple.Create(_tempEmployee.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempEmployee.ListID, xmlErrorString))
                glog.LogEntry(gError, "Employee table. ListID: " & _tempEmployee.ListID & ". Error . " & xmlErrorString, gMyName, False)
                NewError(TableNameQB, "AddRecords", xmlErrorString, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Employee table. ListID:" & _tempEmployee.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a modify request for one employee, retrying while QuickBooks answers with status 3200
    ''' and taking a fresh EditSequence from each such answer. On success it updates each custom
    ''' field, queries the record back by ListID and, when refresh is enabled, writes it to the
    ''' database.
    ''' </summary>
    Private Sub ModRecords(_tempEmployee As Employee, _requestID As Integer)
        Try
            ' Setting Event
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            '----------------- CANCEL CODE  ------------------
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _editedListId As String = ""
            Dim xmlErrorString As String = ""
            xmlErrorString = _tempEmployee.CheckBeforeSend_ModRq()
            If xmlErrorString = "" Then
                ' The loop has no retry limit: it rebuilds and resends as long as gStatusCode is
                ' "3200" and leaves on any other code.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A build failure exits the whole method from inside the loop, with nothing
                    ' recorded in the XML lists.
                    If Not _tempEmployee.BuildXml_ModRq() = "" Then
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode = "3200" Then
                        Dim _employeeList As New List(Of Employee)
                        WalkEmployeeQueryRs(_employeeList, gResponse, False, True)
                        ' The EditSequence from the 3200 response replaces the stale one on
                        ' _tempEmployee, so the next BuildXml_ModRq uses it.
                        _tempEmployee.EditSequence = _employeeList.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop While True
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' Only the final attempt's request and response are recorded; earlier 3200
                ' attempts are not kept.
                gRequestXmlList.Add(Tuple.Create(_tempEmployee.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempEmployee.ListID, gResponse & gResponseQBError))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    employeeList = New List(Of Employee)
                    WalkEmployeeQueryRs(employeeList, gResponse, False, True)
                    ' The ListID read back from the modify response drives both the custom field
                    ' requests and the refresh query.
                    _editedListId = employeeList.First.ListID
                    ' ---------------- MODIFY CUSTOM FIELDS
                    CustomFieldsListMaker(_tempEmployee.CustomField1, _tempEmployee.CustomField2, _tempEmployee.CustomField3, _tempEmployee.CustomField4, _tempEmployee.CustomField5, _tempEmployee.CustomField6, _tempEmployee.CustomField7, _tempEmployee.CustomField8, _tempEmployee.CustomField9, _tempEmployee.CustomField10, _tempEmployee.CustomField11, _tempEmployee.CustomField12, _tempEmployee.CustomField13, _tempEmployee.CustomField14, _tempEmployee.CustomField15)
                    ' As in AddRecords, _tempCount supplies request IDs and is not incremented for
                    ' fields skipped by Continue For.
                    Dim _tempCount As Integer = 0
                    For Each _field In gCustomFieldList
                        Try
                            BuildXmlTableHeaderModRq("DataExt", _tempCount)
                            If Not BuildDataExtMod(_field, TableNameQB, _editedListId, "", "", "", "", "") Then Continue For
                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest
                            GetAttributesFromModRs("DataExt")
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _field, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, "Error modifying record. Table: Employee. " & gStatusMessage & ". Custom Field: " & _field, gMyName, False)
                            End If
                            gRequestXmlList.Add(Tuple.Create(_editedListId, gXmlBuilder.GetXmlRequest))
                            gResponseXmlList.Add(Tuple.Create(_editedListId, gResponse & gResponseQBError))
                            _tempCount += 1
                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & _field, gIDKEYUpdating, Nothing)
                            glog.LogEntry(gError, "Error modifying record. Table: Employee. " & ex.Message & ". Custom Field: " & _field, gMyName, False)
                            _tempCount += 1
                            Continue For
                        End Try
                    Next
                    ' ---------------- Refresh the database with the listID
                    SendRequestToQB_ListID(TableNameQB, qbTableName.Employee, _editedListId)
                    GetAttributes(TableNameQB)
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gOperationResult = "Updated"
                        If gRefreshDatabase Then
                            ' ---------------- REPLACE WITH DB CURRENT DATA
                            employeeList = New List(Of Employee)
                            WalkEmployeeQueryRs(employeeList, gResponse, False, False)
                            ' No local rows are deleted before this write, since the ListID is
                            ' unchanged by a modify.
                            employeeList.First.UserData = gUserData
                            SendResponseToDatabase(employeeList)
                            SetOperationFieldListID(TableNameDB, _editedListId)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If
                        ' The refresh query's request and response are appended only when it
                        ' succeeded, after the pairs for the modify and each custom field.
                        gRequestXmlList.Add(Tuple.Create(_editedListId, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_editedListId, gResponse & gResponseQBError))
                    Else
                        ' A failed refresh is logged and recorded, but gOperationResult keeps its
                        ' earlier value and the row is not flagged through
                        ' SetOperationFieldListID.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "Employee is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database Employee Table. " & gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating, Nothing)
                    End If
                Else
                    ' The modify was rejected or returned nothing, so the row is flagged under its
                    ' local ListID and no custom field or refresh requests are sent.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: Employee. " & gStatusMessage, gMyName, False)
                    SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempEmployee.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempEmployee.ListID, xmlErrorString))
                glog.LogEntry(gError, "Employee table. ListID: " & _tempEmployee.ListID & ". Error . " & xmlErrorString, gMyName, False)
                NewError(TableNameQB, "ModRecords", xmlErrorString, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Employee table. ListID:" & _tempEmployee.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the parsed employees to the local database through the populate routine matching
    ''' gDatabaseSchema.DbType; Azure and SQLServer share the SQL Server routine. A type not listed
    ''' matches no Case, so nothing is written and nothing is logged. Exceptions are logged and
    ''' recorded with an empty key.
    ''' </summary>
    Private Sub SendResponseToDatabase(_employeeList As List(Of Employee))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Call AccessPopulate(_employeeList)
                Case DatabaseType.Azure
                    Call SQLServerPopulate(_employeeList)
                Case DatabaseType.SQLServer
                    Call SQLServerPopulate(_employeeList)
                Case DatabaseType.MySQL
                    Call MySQLServerPopulate(_employeeList)
                Case DatabaseType.Oracle
                    Call OraclePopulate(_employeeList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Employee Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
