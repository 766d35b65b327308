' Pushes pending credit memo changes from the local database to QuickBooks. UpdateQB gathers the
' rows flagged for update, add and delete into one list and loads each memo's line rows. It then
' hands each memo, by its Operation value, to DeleteRecords, AddRecords or ModRecords with a
' request ID. The helpers share module-level state: gXmlBuilder builds and sends requests, and
' gResponse, gStatusCode, gStatusSeverity and gStatusMessage carry the latest reply, while the
' request and response XML are appended to gRequestXmlList and gResponseXmlList. gCancel is
' checked between steps, and gRefreshDatabase decides whether local rows are rewritten to match
' QuickBooks.
Imports System.IO
Imports EDI.Constant
Imports Enumerations

Partial Public Class CreditMemos
#Region "Public class methods"

#Region "Update QB Methods"

    ''' <summary>
    ''' Update credit memos to QB based on database data
    ''' Check for CRUD into the database
    ''' Add records to QB from database
    ''' Update records to QB from database
    ''' </summary>
    ''' <returns>True if success. False otherwise.</returns>
    Public Function UpdateQB() As Boolean
        ' Only exceptions that escape the per-memo handler below reach the outer Catch, which
        ' makes the whole call return False.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. CreditMemo table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. CreditMemo table.")
            gRecordSent = 0

            ' requestID starts at 1 and goes up once per memo, whether the memo succeeds or
            ' throws. For example, the third memo in the list is sent with ID 3.
            Dim requestID = 1
            ' The lists are recreated on each call, so the stored XML covers only this run.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            creditMemoListToUpd = New List(Of CreditMemo)

            ' Check for CRUD into db 
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A Nothing reader means there are no rows of this kind, and the step is skipped.
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim creditMemoTemp As New CreditMemo
                    creditMemoTemp.SetDataFromDB(dataReaderObject)
                    creditMemoListToUpd.Add(creditMemoTemp)
                Loop
                dataReaderObject.Close()
            End If

            ' Add rows are appended after update rows, and delete rows come last. Memos are
            ' processed in that list order.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim creditMemoTemp As New CreditMemo
                    creditMemoTemp.SetDataFromDB(dataReaderObject)
                    creditMemoListToUpd.Add(creditMemoTemp)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim creditMemoTemp As New CreditMemo
                    creditMemoTemp.SetDataFromDB(dataReaderObject)
                    creditMemoListToUpd.Add(creditMemoTemp)
                Loop
                dataReaderObject.Close()
            End If
            ' Exit Function here returns False, because no return value has been set yet. No
            ' request has been sent at this point.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            For Each _tempCreditMemo In creditMemoListToUpd
                ' Line rows are keyed by the parent memo's TxnID in the creditmemolineret table.
                dataReaderObject = GetDataRecordsByTableChildName("creditmemolineret", _tempCreditMemo.TxnID)
                Do While dataReaderObject.Read
                    Dim CreditMemoLineRetTemp As New CreditMemoLineRet
                    CreditMemoLineRetTemp.SetDataFromDB(dataReaderObject)
                    _tempCreditMemo.creditMemoLineRetList.Add(CreditMemoLineRetTemp)
                Loop
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If
            Next
            ' These totals come from the table entry for gCurrentTableNameDB. They are the second
            ' argument of RecordEvent, so progress reads as, for example, 2 of 5 deleted.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            For Each _tempCreditMemo In creditMemoListToUpd
                Try
                    ' These globals are read by the helpers. NewError receives gIDKEYUpdating, and
                    ' AddRecords copies gUserData onto the refreshed record.
                    gIDKEYUpdating = _tempCreditMemo.TxnID
                    gUserData = _tempCreditMemo.UserData
                    ' A memo whose Operation matches none of the three strings is skipped, but it
                    ' still uses up a request ID.
                    If _tempCreditMemo.Operation = "delete" Then
                        DeleteRecords(_tempCreditMemo)
                    End If
                    If _tempCreditMemo.Operation = "add" Then
                        AddRecords(_tempCreditMemo, requestID)
                    End If
                    If _tempCreditMemo.Operation = "update" Then
                        ModRecords(_tempCreditMemo, requestID)
                    End If
                    requestID = requestID + 1
                Catch ex As Exception
                    ' The ID is still advanced, and the loop continues, so one failing memo does
                    ' not stop the rest.
                    requestID = requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks CreditMemo table. TxnID:" & _tempCreditMemo.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try
                ' Cancel is checked only after a memo finishes, so the memo in progress is never
                ' cut off midway.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If
            Next

            ' TraceUpdateSave runs once, after every memo has been handled.
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            ' An exception may leave a reader open partway through a loop, so it is closed here.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks CreditMemo table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Delete a record from QB and, if gRefreshDatabase is set, from the database
    ''' </summary>
    Private Sub DeleteRecords(_tempCreditMemo As CreditMemo)
        Try

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            ' Cancelling here returns before any delete request is sent.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            'deleting from QuickBooks
            DeleteTxnRecordFromQB(_tempCreditMemo.TxnID, TableNameQB)

            'storing request and response
            gRequestXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gXmlBuilder.GetXmlRequest))
            ' gResponseQBError is appended to the reply, so QuickBooks error text is kept with the
            ' response.
            gResponseXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gResponse & gResponseQBError))
            'If record deleted from QB successful, delete it from database
            If gStatusCode = "0" Then
                ' A status code of "0" counts as success. The delete counter and the progress
                ' event move only then.
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCreditMemo.TxnID, gMyName, False)
                ' When gRefreshDatabase is not set, the memo is removed from QuickBooks only, and
                ' the local row stays.
                If gRefreshDatabase Then
                    'deleting from database
                    DeleteTxnRecordFromDB(TableNameDB, _tempCreditMemo.TxnID, False)
                    ' The child rows keyed by the memo's TxnID are removed: linked transactions,
                    ' lines and line groups.
                    DeleteChildRecordFromDB("linkedtxnret", _tempCreditMemo.TxnID)
                    DeleteChildRecordFromDB("creditmemolineret", _tempCreditMemo.TxnID)
                    DeleteChildRecordFromDB("creditmemolinegroupret", _tempCreditMemo.TxnID)
                    ' Lines inside a group are keyed by the group's TxnLineID rather than the
                    ' memo's TxnID, so each group's lines are deleted separately.
                    For Each _creditMemoLineGroupRet In _tempCreditMemo.creditMemoLineGroupRetList
                        DeleteChildRecordFromDB("creditmemolineret", _creditMemoLineGroupRet.TxnLineID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCreditMemo.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: CreditMemo. Record: " & _tempCreditMemo.TxnID & ". " & gStatusMessage, gMyName, False)
                ' A failed delete passes the row to SetOperationFieldTxnID, the same call made
                ' after a failed add.
                SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            ' The exception is logged and not rethrown, so UpdateQB's per-memo Catch is not
            ' reached for it.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. CreditMemo table. TxnID:" & _tempCreditMemo.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' add a credit memo record to QB
    ''' </summary>
    Private Sub AddRecords(_tempCreditMemo As CreditMemo, _requestID As Integer)
        Dim attList As String
        ' txnID will hold the ID that QuickBooks assigns in the add response. This ID differs from
        ' the local _tempCreditMemo.TxnID.
        Dim txnID As String = ""
        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            'checking before sending
            attList = _tempCreditMemo.CheckBeforeSend_AddRq

            'if everything is fine
            If attList = "" Then

                'building the request
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq ends the add before the request is sent.
                If _tempCreditMemo.BuildXml_AddRq <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                'sending the request
                gResponse = gXmlBuilder.NewSendRequest
                ' GetAttributesFromAddRs fills the status globals that the checks below read.
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult takes the QuickBooks error text when there is one, and the
                ' severity otherwise.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                'storing request and response
                gRequestXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gResponse))

                'processing the response
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' Any severity other than "Error" counts as added, as long as a response came
                    ' back. This includes warnings.
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    'parsing the response
                    creditMemoList = New List(Of CreditMemo)
                    ' The add response is parsed, and the first memo's TxnID is taken as the new
                    ' QuickBooks ID. If the parse yields no memo, First throws and the outer Catch
                    ' handles it.
                    WalkCreditMemoQueryRs(creditMemoList, gResponse, True, False)
                    txnID = creditMemoList.First.TxnID

                    ' The fifteen custom field values are collected into gCustomFieldList. Each
                    ' field is then written as its own DataExt request against the new txnID.
                    CustomFieldsListMaker(_tempCreditMemo.CustomField1, _tempCreditMemo.CustomField2, _tempCreditMemo.CustomField3, _tempCreditMemo.CustomField4, _tempCreditMemo.CustomField5, _tempCreditMemo.CustomField6, _tempCreditMemo.CustomField7, _tempCreditMemo.CustomField8, _tempCreditMemo.CustomField9, _tempCreditMemo.CustomField10, _tempCreditMemo.CustomField11, _tempCreditMemo.CustomField12, _tempCreditMemo.CustomField13, _tempCreditMemo.CustomField14, _tempCreditMemo.CustomField15)
                    ' count serves as the request ID for the DataExt requests, starting at 0.
                    Dim count = 0

                    For Each field In gCustomFieldList
                        Try
                            BuildXmlTableHeaderModRq("DataExt", count)
                            ' When BuildDataExtMod returns False, Continue For skips the
                            ' increment, so the next field reuses the same ID. For example, if
                            ' field 1 is skipped, field 2 is still sent with ID 0.
                            If Not (BuildDataExtMod(field, count, "", "", "", TableNameQB, txnID, "")) Then
                                Continue For
                            End If
                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest
                            GetAttributesFromModRs("DataExt")

                            ' An error on a custom field is logged, but it does not stop the other
                            ' fields or the database refresh.
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & field, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & gStatusMessage & ". Custom Field: " & field, gMyName, False)
                            End If

                            'storing request and response
                            gRequestXmlList.Add(Tuple.Create(txnID, gXmlBuilder.GetXmlRequest))
                            gResponseXmlList.Add(Tuple.Create(txnID, gResponse & gResponseQBError))

                            count = count + 1
                        Catch ex As Exception

                            ' A thrown field error still advances count, so later fields keep
                            ' distinct IDs.
                            NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & field, gIDKEYUpdating, Nothing)
                            glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & ex.Message & ". Custom Field: " & field, gMyName, False)
                            count = count + 1
                        End Try
                    Next


                    If gRefreshDatabase Then
                        'populating the database
                        SendRequestToQB_TxnID(TableNameQB, qbTableName.CreditMemo, txnID)
                        GetAttributes(TableNameQB)
                        If gStatusSeverity <> "Error" And gResponse <> "" Then

                            'parsing the response
                            creditMemoList = New List(Of CreditMemo)
                            WalkCreditMemoQueryRs(creditMemoList, gResponse, False, False)
                            ' The local UserData is carried over to the record returned by
                            ' QuickBooks.
                            creditMemoList.First.UserData = gUserData

                            ' The local row under the old TxnID is removed only once the refresh
                            ' has returned the record to write back.
                            DeleteTxnRecordFromDB(TableNameDB, _tempCreditMemo.TxnID, False)
                            ' The same child rows as in DeleteRecords are removed, all keyed by
                            ' the old local TxnID.
                            DeleteChildRecordFromDB("linkedtxnret", _tempCreditMemo.TxnID)
                            DeleteChildRecordFromDB("creditmemolineret", _tempCreditMemo.TxnID)
                            DeleteChildRecordFromDB("creditmemolinegroupret", _tempCreditMemo.TxnID)
                            For Each _creditMemoLineGroupRet In _tempCreditMemo.creditMemoLineGroupRetList
                                DeleteChildRecordFromDB("creditmemolineret", _creditMemoLineGroupRet.TxnLineID)
                            Next
                            RaiseEvent StatusEvent("Record deleted on the database...")

                            'sending to the database
                            SendResponseToDatabase(creditMemoList)
                            ' "Added" replaces the severity or error text set earlier, but only
                            ' when the refresh succeeds.
                            gOperationResult = "Added"

                            ' The marking uses the new QuickBooks TxnID, because the written rows
                            ' are stored under that ID.
                            SetOperationFieldTxnID(TableNameDB, creditMemoList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' This specific not-found message gets an extra warning before the
                            ' generic error is logged.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "CreditMemo is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Populating  CreditMemo   Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating, Nothing)
                            ' The memo is in QuickBooks now; the row kept under the local TxnID is
                            ' marked so that it is not added again.
                            SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                        End If
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If

                Else
                    ' A rejected add is recorded as an error and the local row is marked, as with
                    ' a failed delete.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: CreditMemo. " & gStatusMessage, gMyName, False)
                    SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                'storing request and response
                gRequestXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, ""))
                ' No request is sent, so an empty request is stored and the validation text stands
                ' in as the response.
                gResponseXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, attList))

                glog.LogEntry(gError, "CreditMemo table. TxnID: " & _tempCreditMemo.TxnID & ". Error . " & attList, gMyName, False)
                NewError(TableNameQB, "AddRecords", attList, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' This Catch also covers exceptions from the response parsing and the refresh, such as
            ' First on an empty list.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. CreditMemo table. TxnID:" & _tempCreditMemo.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

#End Region

#End Region '---------------------------------------------------------------------------------------------------------------------------

#Region "Public events"

#End Region '---------------------------------------------------------------------------------------------------------------------------

End Class
