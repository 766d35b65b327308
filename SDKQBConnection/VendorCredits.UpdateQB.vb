' Pushes pending VendorCredit changes from the MySQL tables to QuickBooks, and copies deletions
' made in QuickBooks back into the database. UpdateQB gathers the rows marked for update, add and
' delete and attaches each one's expense and item lines. It then dispatches each record by its
' Operation value to DeleteRecords, AddRecords or ModRecords, giving each a running request ID.
' Those methods send QBXML through the shared gXmlBuilder, read the outcome from shared globals
' such as gStatusCode, gStatusSeverity and gResponse, and record a request/response pair. When
' gRefreshDatabase is set, they also rewrite the local row and its child tables from the
' QuickBooks reply. HandlesDeletedTxnFromQB separately removes rows for transactions that
' QuickBooks reports as deleted, and failures throughout are logged and passed to NewError rather
' than rethrown.
Imports System.IO
Imports Enumerations

Partial Public Class VendorCredits

    ''' <summary>
    ''' Gets all transactions deleted from QuickBooks and deletes the record on the MySQL database.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            'Gets record deleted from QuickBooks
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.VendorCredit)

            'Selects attributes from the QBXML response
            GetAttributesTxnDeleted()

            ' Status code "0" is treated as success; with any other code nothing is walked or
            ' deleted and the method simply returns.
            If gStatusCode = "0" Then
                'Gets deleted transactions returned by QuickBooks
                WalkTxnDeletedRetQueryRs()

                Dim result As Boolean = False
                For Each txnDeleted As TxnDeletedRet In gTxnDeletedRetList

                    ' The four line tables are cleared before the parent row, and every delete is
                    ' keyed by the deleted transaction's TxnID.
                    DeleteChildRecordFromDB("linkedtxnret", txnDeleted.TxnID)
                    DeleteChildRecordFromDB("expenselineret", txnDeleted.TxnID)
                    DeleteChildRecordFromDB("itemlineret", txnDeleted.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", txnDeleted.TxnID)
                    DeleteTxnRecordFromDB(TableNameDB, txnDeleted.TxnID, result)


                    'Log info about deleted transaction
                    If result Then
                        ' An info entry is written only when result is True after the parent
                        ' delete.
                        glog.LogEntry(gInfo, txnDeleted.PrintData, "TxnDeleted")
                    End If

                Next
            End If

        Catch ex As Exception
            ' An exception here ends the whole pass, so deleted transactions later in
            ' gTxnDeletedRetList are not processed.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB VendorCredit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Receives a list of data records from the MySQL database and deletes, adds or modifies the corresponding records on QuickBooks.
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. VendorCredit table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. VendorCredit table.")
            ' Only gRecordSent is reset here; the added, updated and deleted counters are
            ' incremented inside the per-record methods.
            gRecordSent = 0


            ' LineRequestID gives each record's QBXML request its own ID, starting at 1 and
            ' advancing once per record whatever the outcome.
            Dim LineRequestID As Integer = 1
            ' Fresh lists for each run collect one request/response pair per attempted record,
            ' keyed by TxnID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            vendorCreditListToUpd = New List(Of VendorCredit)

            ' Records are queued in a fixed order: rows to update, then rows to add, then rows to
            ' delete, and they are processed later in that same order. A query that returns
            ' Nothing just skips its group.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            Dim _tempVendorCredit As VendorCredit
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    _tempVendorCredit = New VendorCredit
                    _tempVendorCredit.SetDataFromDB(dataReaderObject)
                    vendorCreditListToUpd.Add(_tempVendorCredit)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    _tempVendorCredit = New VendorCredit
                    _tempVendorCredit.SetDataFromDB(dataReaderObject)
                    vendorCreditListToUpd.Add(_tempVendorCredit)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    _tempVendorCredit = New VendorCredit
                    _tempVendorCredit.SetDataFromDB(dataReaderObject)
                    vendorCreditListToUpd.Add(_tempVendorCredit)
                Loop
                dataReaderObject.Close()
            End If

            ' Cancellation is checked once all three groups are loaded and before any child lines
            ' are read.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Expense and item lines are loaded for every queued record, deletions included,
            ' before any request is sent. These readers are used without the Nothing check applied
            ' to the three queries above.
            For Each _tempVendorCredit In vendorCreditListToUpd

                dataReaderObject = GetDataRecordsByTableChildName("expenselineret", _tempVendorCredit.TxnID)
                Dim expenseLine As ExpenseLineRet
                Do While dataReaderObject.Read
                    expenseLine = New ExpenseLineRet
                    expenseLine.SetDataFromDB(dataReaderObject)
                    _tempVendorCredit.expenseLineRetList.Add(expenseLine)
                Loop
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("itemlineret", _tempVendorCredit.TxnID)
                Dim itemLine As ItemLineRet
                Do While dataReaderObject.Read
                    itemLine = New ItemLineRet
                    itemLine.SetDataFromDB(dataReaderObject)
                    _tempVendorCredit.itemLineRetList.Add(itemLine)
                Loop
                dataReaderObject.Close()

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' These totals are the denominators for RecordEvent progress; for example, the third
            ' successful add out of ten raises RecordEvent(3, 10).
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            For Each _tempVendorCredit In vendorCreditListToUpd

                Try
                    ' gIDKEYUpdating and gUserData are shared state: NewError receives
                    ' gIDKEYUpdating, and AddRecords and ModRecords copy gUserData onto the record
                    ' parsed from the reply.
                    gIDKEYUpdating = _tempVendorCredit.TxnID
                    gUserData = _tempVendorCredit.UserData
                    ' Operation must match "delete", "add" or "update" exactly; any other value
                    ' sends nothing for that record, but the record still uses up a request ID.
                    If _tempVendorCredit.Operation = "delete" Then
                        DeleteRecords(_tempVendorCredit)
                    End If

                    If _tempVendorCredit.Operation = "add" Then
                        AddRecords(_tempVendorCredit, LineRequestID)
                    End If

                    If _tempVendorCredit.Operation = "update" Then
                        ModRecords(_tempVendorCredit, LineRequestID)
                    End If

                    LineRequestID += 1
                Catch ex As Exception
                    ' Advancing here as well keeps the IDs distinct after a failure: with three
                    ' records, if the second throws, the third still gets ID 3.
                    LineRequestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks VendorCredit table. " & "TxnID:" & _tempVendorCredit.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' Reached only when the loop finished without a cancel.
            TraceUpdateSave(TableNameQB)

            UpdateQB = True

        Catch ex As Exception
            ' The reader may still be open from any of the loads above, so it is closed before the
            ' failure is reported.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks VendorCredit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            UpdateQB = False
        End Try
    End Function

    ''' <summary>
    '''  Delete records on QuickBooks for a single data record from the VendorCredit table.
    ''' </summary>
    ''' <param name="_tempVendorCredit">Represents a data record from the VendorCredit MySQL database table.</param>
    Private Sub DeleteRecords(_tempVendorCredit As VendorCredit)
        ' Deletes one transaction in QuickBooks by TxnID. On success it can also remove the local
        ' row and its lines; on failure the local row is marked through SetOperationFieldTxnID.
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            'Deleting a single record on QuickBooks.
            DeleteTxnRecordFromQB(_tempVendorCredit.TxnID, TableNameQB)

            ' The stored delete response is gResponse with gResponseQBError appended, so the text
            ' from either source is kept.
            gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempVendorCredit.TxnID, gMyName)
                ' With gRefreshDatabase off, QuickBooks is changed but the local rows stay, and
                ' only a warning is logged.
                If gRefreshDatabase Then
                    'Delete record in the MySQL database.
                    DeleteTxnRecordFromDB(TableNameDB, _tempVendorCredit.TxnID)

                    DeleteChildRecordFromDB("linkedtxnret", _tempVendorCredit.TxnID)
                    DeleteChildRecordFromDB("expenselineret", _tempVendorCredit.TxnID)
                    DeleteChildRecordFromDB("itemlineret", _tempVendorCredit.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", _tempVendorCredit.TxnID)

                    ' Item lines nested under a group are keyed by the group line's TxnLineID, not
                    ' by the transaction's TxnID, so they need this separate pass.
                    For Each itemGroupLine As ItemGroupLineRet In _tempVendorCredit.itemGroupLineRetList
                        DeleteChildRecordFromDB("itemlineret", itemGroupLine.TxnLineID)
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempVendorCredit.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")

                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If

            Else
                ' The reply's gStatusMessage is the error text recorded for the failed delete, and
                ' the local row is kept.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. " & "Table: VendorCredit. Record: " & _tempVendorCredit.TxnID & ". " & gStatusMessage, gMyName)
                SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. VendorCredit table. " & "TxnID:" & _tempVendorCredit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Adds records on QuickBooks for a single data record from the VendorCredit table.
    ''' </summary>
    ''' <param name="_tempVendorCredit">Represents a data record from the VendorCredit MySQL database table.</param>
    ''' <param name="_requestID">ID of the QBXML open request being processed.</param>
    Private Sub AddRecords(_tempVendorCredit As VendorCredit, _requestID As Integer)
        ' Sends one new credit to QuickBooks after local validation. On success, and if refreshing
        ' is on, the local copy is replaced with the record from the reply.
        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim errorStr As String = ""

            ' CheckBeforeSend_AddRq returns an empty string when the record passes its checks; any
            ' other text is the reason it is not sent.
            errorStr = _tempVendorCredit.CheckBeforeSend_AddRq

            If errorStr = "" Then
                ' Header, body and footer are built on gXmlBuilder in this order before
                ' NewSendRequest sends the assembled request. A non-empty return from
                ' BuildXml_AddRq leaves the method before anything is sent, counted or added to
                ' the XML lists.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                If _tempVendorCredit.BuildXml_AddRq <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest()

                ' The reply's status is read into the shared globals that the lines below test; a
                ' QuickBooks error text takes precedence over the severity as the operation
                ' result.
                GetAttributesFromAddRs(TableNameQB)
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gResponse))


                ' Success needs both a severity other than "Error" and a non-empty reply; an empty
                ' reply counts as failure even without an error severity.
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase Then
                        ' The class-level list is replaced so that it holds only the records
                        ' parsed from this reply.
                        vendorCreditList = New List(Of VendorCredit)

                        ' The list is rebuilt from the response, so First is the credit just
                        ' added. If parsing yields no record, First throws and the catch below
                        ' logs it, and the local rows below are kept.
                        WalkVendorCreditQueryRs(vendorCreditList, gResponse, True, False)
                        ' The credit is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local TxnID is marked so that it is not added again.
                        If vendorCreditList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)

                        'Added for exporting user data value from BC to QuickBooks.
                        vendorCreditList.First.UserData = gUserData

                        ' The row under the database TxnID and all its child rows are removed
                        ' before the reply is written. Without this, the old copy would remain
                        ' beside the refreshed credit, which is stored under the TxnID that
                        ' QuickBooks returned.
                        DeleteTxnRecordFromDB(TableNameDB, _tempVendorCredit.TxnID)

                        'Delete child records if parent is deleted.
                        DeleteChildRecordFromDB("linkedtxnret", _tempVendorCredit.TxnID)
                        DeleteChildRecordFromDB("expenselineret", _tempVendorCredit.TxnID)
                        DeleteChildRecordFromDB("itemlineret", _tempVendorCredit.TxnID)
                        DeleteChildRecordFromDB("itemgrouplineret", _tempVendorCredit.TxnID)

                        For Each itemGroupLine As ItemGroupLineRet In _tempVendorCredit.itemGroupLineRetList
                            DeleteChildRecordFromDB("itemlineret", itemGroupLine.TxnLineID)
                        Next

                        RaiseEvent StatusEvent("Record deleted on the database...")

                        ' The parsed reply, with user data copied onto its first record, is
                        ' written back as the new local copy.
                        SendResponseToDatabase(vendorCreditList)


                        ' The operation field is then set for the TxnID taken from the reply, not
                        ' for the TxnID the row was read under.
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, vendorCreditList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")

                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If


                Else
                    ' On a failed add nothing local is deleted; the error is recorded and the
                    ' existing row is marked under its database TxnID.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. " & "Table: VendorCredit. " & gStatusMessage, gMyName)
                    SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' A record that fails validation still adds a pair to the XML lists, with an empty
                ' request and the validation text as its response.
                gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, errorStr))
                glog.LogEntry(gError, "VendorCredit table. TxnID: " & _tempVendorCredit.TxnID & ". Error . " & errorStr, gMyName)
                NewError(TableNameQB, "AddRecords", errorStr, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. VendorCredit table. " & "TxnID:" & _tempVendorCredit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Modifies records on QuickBooks for a single data record from the VendorCredit table.
    ''' </summary>
    ''' <param name="_tempVendorCredit">Represents a data record from the VendorCredit MySQL database table.</param>
    ''' <param name="_requestID">ID of the QBXML open request being processed.</param>
    Private Sub ModRecords(_tempVendorCredit As VendorCredit, _requestID As Integer)
        ' Sends a modify request for one credit, retrying as the status code requires, and on
        ' success can rewrite the local copy from the reply.
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim errorStr As String = ""
            Dim errorStrAgg As String = ""

            ' An empty result from CheckBeforeSend_ModRq means the record may be sent; otherwise
            ' that text is logged and recorded instead.
            errorStrAgg = _tempVendorCredit.CheckBeforeSend_ModRq

            If errorStrAgg = "" Then
                Dim vendorCreditListModRq As List(Of VendorCredit)
                ' The request is rebuilt and resent as long as the reply's status code is "3200".
                ' Each time, EditSequence is copied from the first record in that reply, so the
                ' next attempt carries the value QuickBooks returned. Any other code ends the
                ' loop.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    If _tempVendorCredit.BuildXml_ModRq <> "" Then
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest()

                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then
                        vendorCreditListModRq = New List(Of VendorCredit)
                        WalkVendorCreditQueryRs(vendorCreditListModRq, gResponse, False, True)
                        _tempVendorCredit.EditSequence = vendorCreditListModRq.First.EditSequence
                    End If

                Loop While gStatusCode = "3200"

                ' Only the last attempt's reply counts, because each pass of the loop overwrites
                ' gResponse and the status globals.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gResponse))


                ' The same success test as for adds: the severity must not be "Error" and the
                ' reply must not be empty.
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    ' gOperationResult becomes "Updated" whether or not the database is refreshed
                    ' below.
                    gOperationResult = "Updated"

                    If gRefreshDatabase Then

                        vendorCreditList = New List(Of VendorCredit)

                        WalkVendorCreditQueryRs(vendorCreditList, gResponse, False, True)

                        'Added for exporting user data value from BC to QuickBooks.
                        vendorCreditList.First.UserData = gUserData

                        ' mRefreshing is true only around this write; the add path writes its
                        ' reply without setting it.
                        mRefreshing = True
                        SendResponseToDatabase(vendorCreditList)
                        mRefreshing = False

                        ' The operation field is set for the TxnID of the first record parsed from
                        ' the reply.
                        SetOperationFieldTxnID(TableNameDB, vendorCreditList.First.TxnID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")

                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If

                Else
                    ' On a failed modify the local row and its lines stay as they were, and the
                    ' row is marked under its database TxnID.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. " & "Table: VendorCredit. " & gStatusMessage, gMyName)
                    SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If

            Else
                ' As with adds, a validation failure still records a pair, pairing an empty
                ' request with the validation text.
                gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, errorStrAgg))
                glog.LogEntry(gError, "VendorCredit table. TxnID: " & _tempVendorCredit.TxnID & ". Error . " & errorStrAgg, gMyName)
                NewError(TableNameQB, "ModRecords", errorStrAgg, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. VendorCredit table. " & "TxnID:" & _tempVendorCredit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

End Class
