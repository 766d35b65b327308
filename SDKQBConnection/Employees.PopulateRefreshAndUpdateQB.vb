' Moves employee records between QuickBooks and the database in both directions. Populate fills
' the employee table from a full query. RefreshFromQB first removes rows for employees that
' QuickBooks reports as deleted, then writes the changed records. UpdateQB reads the pending add,
' update and delete rows with their child contacts, notes and earnings and sends them to
' QuickBooks. The methods pass results through shared globals such as gResponse, gStatusCode,
' gStatusMessage, gRetCount, gCancel and the record counters, so each request helper must run
' before the status it sets is read, and cancellation is checked between steps.
Imports SDKDatabase
Imports Enumerations

Partial Public Class Employees

    ''' <summary>
    ''' Database-side table name, used for every database call in this file, while TableNameQB is
    ''' used for QuickBooks requests and error entries.
    ''' </summary>
    Public Const TableNameDB As String = "employee"

    ''' <summary>
    ''' Pushes the custom field values of _sendEmployee to QuickBooks against the ListID of
    ''' _sentEmployee. It returns False if building the list throws or no field is updated.
    ''' </summary>
    Private Function UpdateCustomFields(_sendEmployee As Employee, _sentEmployee As Employee) As Boolean

        Try
            ' Stays False unless at least one field's response comes back without Error severity.
            Dim updateSuccess As Boolean = False
            ' There are 0 to 15 Custom fields
            CustomFieldsListMaker(_sendEmployee.CustomField1, _sendEmployee.CustomField2, _sendEmployee.CustomField3, _sendEmployee.CustomField4, _sendEmployee.CustomField5, _sendEmployee.CustomField6, _sendEmployee.CustomField7, _sendEmployee.CustomField8, _sendEmployee.CustomField9, _sendEmployee.CustomField10, _sendEmployee.CustomField11, _sendEmployee.CustomField12, _sendEmployee.CustomField13, _sendEmployee.CustomField14, _sendEmployee.CustomField15)

            '*** QBSDK v13 can not handle list of CustomFieldRet and CustomFieldAdd, don't understand why.
            'only date for each customfield is return to FrankenBill
            'i.e. CustomField1 changes, then send only CustomField1 to QB
            'got to send 1 customfield to QB per transaction to avoid error
            'if desc in customfield is char()<>"" then add else fetch

            'each customfield1 to 15, send request if not "".:
            Dim customCounter As Integer = 0

            ' Each entry in gCustomFieldList, as left by CustomFieldsListMaker, goes through its
            ' own cycle of header, body, footer, send and parse.
            For Each customfieldname As String In gCustomFieldList
                Try
                    BuildXmlTableHeaderModRq("DataExt", customCounter)
                    ' The ListID comes from _sentEmployee, not _sendEmployee. When BuildDataExtMod
                    ' returns False the field is skipped without sending and customCounter is not
                    ' advanced, so the next field reuses the same counter value in its header.
                    If Not BuildDataExtMod(customfieldname, TableNameQB, _sentEmployee.ListID, "", "", "", "", "") Then Continue For
                    BuildXmlTableFooterModRq("DataExt")
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs("DataExt")
                    ' gStatusSeverity is set by the parse on the previous line, so the send, the
                    ' parse and this check must stay in this order.
                    If gStatusSeverity = "Error" Then
                        NewError(TableNameQB, "UpdateCustomFields", gStatusMessage, _sendEmployee.ListID, errorList)
                    Else
                        updateSuccess = True
                    End If
                    ' The result is True once any field's request returns without an exception. A
                    ' response with Error severity is logged and does not count, and the loop
                    ' carries on with the next field.
                    customCounter += 1

                Catch ex As Exception
                    ' A failure on one field is logged against _sentEmployee's ListID and the
                    ' counter still advances, so the remaining fields are still attempted.
                    NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sentEmployee.ListID, errorList)
                    customCounter += 1
                End Try

            Next
            Return updateSuccess

        Catch ex As Exception
            ' Exceptions raised outside the per-field block, such as from CustomFieldsListMaker,
            ' end here and are logged against _sendEmployee's ListID.
            NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sendEmployee.ListID, errorList)
            Return False
        End Try
    End Function

    Public Function GetEmployeeNamesFromQb() As List(Of Employee)
        Dim includeElements As New List(Of String)
        Try
            ' The shared list is replaced on each call, so the result holds only this query's
            ' employees.
            employeeList = New List(Of Employee)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return employeeList
            End If
            ' Sets gRetCount. A count of "0" skips the query and falls through to the
            ' status-message checks below.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.Employee)
            If gRetCount = "0" Then
            Else
                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Employees name...")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return employeeList
                End If
                ' With IncludeRetElement set to Name, the response carries only names, so the
                ' walked Employee objects have only their name filled in.
                includeElements.Add("Name")
                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", includeElements)
                RaiseEvent StatusEvent("QuickBooks Queried: Employees name retrieved")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return employeeList
                End If
                ' An empty response means the send produced nothing; the reason is taken from
                ' gStatusMessage.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Employee: " & gStatusMessage, gMyName, False)
                    Return employeeList
                End If
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    WalkEmployeeQueryRs(employeeList, "", False, False)
                    Return employeeList
                End If
            End If
            ' Reached when the count was zero or the status code was not "0". The not-found
            ' message is logged only as a warning and an empty list is returned.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Employee is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return employeeList
            End If
            glog.LogEntry(gError, "Error GetEmployeeNamesFromQb Employee  Table. " & gStatusMessage, gMyName, False)
            Return employeeList
        Catch ex As Exception
            glog.LogEntry(gError, "Error GetEmployeeNamesFromQb Employee  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetEmployeeNamesFromQb", ex.Message, "", Nothing)
        End Try
        ' Only the exception path gets here, so callers receive Nothing instead of a list and must
        ' check for it.
        Return Nothing
    End Function

    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Employee Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Employee Table.")
            gRecordSent = 0
            employeeList = New List(Of Employee)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Populate runs the same count-then-query sequence as GetEmployeeNamesFromQb but
            ' requests full records rather than names only.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.Employee)
            If gRetCount = "0" Then
            Else
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB(TableNameQB, qbTableName.Employee)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "Employee: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    ' Trace data is saved before the response is walked into employeeList.
                    TracePopulateSave(TableNameQB, "")
                    WalkEmployeeQueryRs(employeeList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    gtotalRecord = employeeList.Count
                    gRecordSent = 0
                    ' The connection must be open before AppendStartQuery and the delete or create
                    ' calls that follow.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Employee Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    AppendStartQuery(TableNameDB)
                    ' With gAppendData "del" and gCreateTablesFromScratch True the table is
                    ' recreated; with "del" and False its rows are deleted; any other gAppendData
                    ' keeps existing rows and the new records are added to them.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    gtotalRecord = employeeList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(employeeList)
                    ' A cancel during the send returns False here without AppendEndQuery and
                    ' without raising CancelEvent from this method.
                    If gCancel Then Return False
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If
            ' An empty employee list in QuickBooks lands here and still returns False, so False
            ' alone does not tell an empty list apart from an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Employee is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            End If
            glog.LogEntry(gError, "Error Populating Employee  Table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Employee  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Employee Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Employee Table.")
            gRecordSent = 0
            employeeList = New List(Of Employee)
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
            ' Deleted employees are removed from the database before the changed-records query
            ' runs. Errors inside are logged and swallowed, so the refresh continues either way.
            HandlesDeletedListFromQB()
            ' No record count is taken here, unlike Populate, even though the status event above
            ' says one is being queried.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Employee)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "Employee: " & gStatusMessage, gMyName, False)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkEmployeeQueryRs(employeeList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                gtotalRecord = employeeList.Count
                gRecordSent = 0
                ' mRefreshing is True only for the duration of this send, which lets
                ' SendResponseToDatabase act differently during a refresh than during a populate.
                mRefreshing = True
                SendResponseToDatabase(employeeList)
                mRefreshing = False
                If gCancel Then Return False
                Return True
            End If
            ' Two wordings of the not-found message are logged as information rather than errors,
            ' because an unchanged table is expected; the method still returns False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Employee table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If
            If gStatusMessage = "Employee table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If
            glog.LogEntry(gError, "Error Refreshing Employee table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Employee table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    Private Sub HandlesDeletedListFromQB()
        Try
            ' The deleted-list query must be followed by GetAttributesListDeleted so that
            ' gStatusCode reflects this request rather than an earlier one.
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.Employee)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                Dim recordDeleted As Boolean = False
                For Each listDeleted As ListDeletedRet In gListDeletedRetList
                    ' For each deleted ListID, the child rows in the three related tables are
                    ' removed before the employee row itself.
                    DeleteChildRecordFromDB("additionalcontactret", listDeleted.ListID)
                    DeleteChildRecordFromDB("additionalnotesret", listDeleted.ListID)
                    DeleteChildRecordFromDB("earningsret", listDeleted.ListID)
                    DeleteListRecordFromDB(TableNameDB, listDeleted.ListID, recordDeleted)
                    ' Only a row that was actually removed is written to the ListDeleted log.
                    If recordDeleted Then glog.LogEntry(gInfo, CStr(listDeleted.PrintData()), "ListDeleted", False)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Employee table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Employee table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Employee table.")
            gRecordSent = 0
            Dim recordIndex As Integer = 1
            ' Request and response XML lists are reset so that entries left over from an earlier
            ' table are not mixed in.
            GlobalVariable.gResponseXmlList = New List(Of Tuple(Of String, String))
            GlobalVariable.gRequestXmlList = New List(Of Tuple(Of String, String))
            employeeListToUpd = New List(Of Employee)

            ' Pending rows are collected in a fixed order: updates, then adds, then deletes. All
            ' three go into employeeListToUpd and are told apart later only by their Operation
            ' value.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim employeeToUpdate As New Employee
                    employeeToUpdate.SetDataFromDB(dataReaderObject)
                    employeeListToUpd.Add(employeeToUpdate)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim employeeToAdd As New Employee
                    employeeToAdd.SetDataFromDB(dataReaderObject)
                    employeeListToUpd.Add(employeeToAdd)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim employeeToDelete As New Employee
                    employeeToDelete.SetDataFromDB(dataReaderObject)
                    employeeListToUpd.Add(employeeToDelete)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Child contacts, notes and earnings are loaded for every pending employee by ListID
            ' before any request is sent, so add and update requests can include them.
            For Each employeeItem As Employee In employeeListToUpd
                dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", employeeItem.ListID)
                While dataReaderObject.Read()
                    Dim contact As New AdditionalContact
                    contact.SetDataFromDB(dataReaderObject)
                    employeeItem.additionalContactList.Add(contact)
                End While
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("additionalnotesret", employeeItem.ListID)
                While dataReaderObject.Read()
                    Dim notes As New AdditionalNotesRet
                    notes.SetDataFromDB(dataReaderObject)
                    employeeItem.AdditionalNotesRetList.Add(notes)
                End While
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("earningsret", employeeItem.ListID)
                While dataReaderObject.Read()
                    Dim earning As New Earnings
                    earning.SetDataFromDB(dataReaderObject)
                    employeeItem.earningsList.Add(earning)
                End While
                dataReaderObject.Close()

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The counts are looked up in gTableList by gCurrentTableNameDB, not by TableNameDB,
            ' so that global must already name this table.
            GlobalVariable.gRecordAddCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).InsertCount
            GlobalVariable.gRecordUpdateCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).UpdateCount
            GlobalVariable.gRecordDeleteCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).DeleteCount

            ' For example, two updates, one add and one delete are processed in the order update,
            ' update, add, delete with recordIndex values 1 through 4. DeleteRecords is not passed
            ' the index.
            For Each employeeRecord As Employee In employeeListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are set before dispatch, so the called routines
                    ' and the error entry in the catch refer to this record.
                    gIDKEYUpdating = employeeRecord.ListID
                    gUserData = employeeRecord.UserData
                    If employeeRecord.Operation = "delete" Then DeleteRecords(employeeRecord)
                    If employeeRecord.Operation = "add" Then AddRecords(employeeRecord, recordIndex)
                    If employeeRecord.Operation = "update" Then ModRecords(employeeRecord, recordIndex)
                    recordIndex += 1
                Catch ex As Exception
                    ' The index advances on failure as well, so a later record's index still
                    ' matches its position in the list.
                    recordIndex += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Employee table. ListID:" & employeeRecord.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Trace data is saved only after every record has been processed without a cancel.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            ' An exception thrown while a reader is open would leave it open; it is closed here
            ' before logging.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Employee table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

End Class
