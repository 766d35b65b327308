' Pushes pending credit card charge changes from the local database into QuickBooks, and mirrors
' deletions that QuickBooks reports back into the database. UpdateQB collects the rows flagged for
' update, add and delete, loads each charge's expense and item lines, then hands each charge to
' DeleteRecords, AddRecords or ModRecords according to its Operation value. These helpers share
' module-level state: the XML builder, gResponse, the status fields filled by the attribute
' readers, the progress counters, and the request/response lists that UpdateQB resets at the start
' of each run. HandlesDeletedTxnFromQB works in the other direction, removing local child and
' header rows for each transaction that QuickBooks lists as deleted. gCancel is checked between
' stages; when it is set, the code raises CancelEvent and returns False.
Partial Public Class CreditCardCharges

    ''' <summary>
    ''' Sends a deleted-transaction query for credit card charges and reads the status attributes
    ''' from the reply. Only a status code of "0" lets it walk the reply into gTxnDeletedRetList and
    ''' delete the matching local rows. Any exception is logged and recorded through NewError and is
    ''' not rethrown, so the caller carries on.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, Enumerations.qbTableName.CreditCardCharge)
            GetAttributesTxnDeleted()

            ' Any status code other than "0" leaves every local table untouched.
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                ' result is declared once for the whole list and is passed to
                ' DeleteTxnRecordFromDB, which may set it. It is read after each header delete to
                ' decide whether that deletion is logged.
                Dim result As Boolean = False
                ' For each deleted TxnID, the three child tables are cleared before the header row
                ' is deleted.
                For Each txnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                    'Create delete expenseLineRet for every CreditCardCharge
                    DeleteChildRecordFromDB("expenselineret", txnDeletedRet.TxnID)
                    'Create delete itemLineRet for every CreditCardCharge
                    DeleteChildRecordFromDB("itemlineret", txnDeletedRet.TxnID)
                    'Create delete itemGroupLineRet for every CreditCardCharge
                    DeleteChildRecordFromDB("itemgrouplineret", txnDeletedRet.TxnID)
                    'Create delete a txn with transaction id
                    DeleteTxnRecordFromDB(TableNameDB, txnDeletedRet.TxnID, result)
                    'Generate the log and the record event

                    If result = True Then
                        ' PrintData of the deleted transaction goes to the info log only when the
                        ' header delete reported success.
                        glog.LogEntry(gInfo, CStr(txnDeletedRet.PrintData), "TxnDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            ' An exception here ends the loop, so any deleted transactions later in the list are
            ' not processed in this call.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB CreditCardCharge table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only on cancel or on an exception outside the per-record loop. A record that
    ''' fails to add, modify or delete is logged and recorded, but the function still returns True.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. CreditCardCharge table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. CreditCardCharge table.")
            ' Counters and both XML lists start empty, so the request/response pairs collected
            ' afterwards belong to this run only.
            gRecordSent = 0
            Dim requestID As Integer = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            Dim temporaryCreditCardCharge As CreditCardCharge
            ' Rows are appended in update, add, delete order, and the dispatch loop below handles
            ' them in that same order.
            creditCardChargeListToUpd = New List(Of CreditCardCharge)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            Else
                ' The update query runs only when the first cancel check passes. The add and
                ' delete queries below run after it without a further check.
                dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
                If Not dataReaderObject Is Nothing Then
                    'Creates a new bill object for querying into the database
                    Do While dataReaderObject.Read
                        ' Each reader row becomes its own CreditCardCharge. SetDataFromDB also
                        ' supplies TxnID, UserData and Operation, which the dispatch loop relies
                        ' on.
                        temporaryCreditCardCharge = New CreditCardCharge()
                        'Sets the values from the database to the bill object
                        temporaryCreditCardCharge.SetDataFromDB(dataReaderObject)
                        'The bill object is now filled with the records to update the list
                        creditCardChargeListToUpd.Add(temporaryCreditCardCharge)
                    Loop
                    ' dataReaderObject is a shared field, so each reader is closed before the next
                    ' query reassigns it.
                    dataReaderObject.Close()
                End If
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                'Creates a new bill object for querying into the database
                Do While dataReaderObject.Read
                    temporaryCreditCardCharge = New CreditCardCharge()
                    'Sets the values from the database to the bill object
                    temporaryCreditCardCharge.SetDataFromDB(dataReaderObject)
                    'The bill object is now filled with the records to update the list
                    creditCardChargeListToUpd.Add(temporaryCreditCardCharge)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                'Creates a new bill object for querying into the database
                Do While dataReaderObject.Read
                    temporaryCreditCardCharge = New CreditCardCharge()
                    'Sets the values from the database to the bill object
                    temporaryCreditCardCharge.SetDataFromDB(dataReaderObject)
                    'The bill object is now filled with the records to update the list
                    creditCardChargeListToUpd.Add(temporaryCreditCardCharge)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            Else
                ' Loads the expense lines and item lines of each collected charge, keyed by its
                ' TxnID, into the charge's own lists before anything is sent to QuickBooks.
                For Each tmpBill As CreditCardCharge In creditCardChargeListToUpd
                    Dim _expenseLineRet As ExpenseLineRet
                    dataReaderObject = GetDataRecordsByTableChildName("expenselineret", tmpBill.TxnID)
                    Do While dataReaderObject.read()
                        _expenseLineRet = New ExpenseLineRet
                        _expenseLineRet.SetDataFromDB(dataReaderObject)
                        tmpBill.expenseLineRetList.Add(_expenseLineRet)
                    Loop
                    dataReaderObject.close()

                    Dim _itemLineRet As ItemLineRet
                    dataReaderObject = GetDataRecordsByTableChildName("itemlineret", tmpBill.TxnID)
                    Do While dataReaderObject.Read()
                        _itemLineRet = New ItemLineRet()
                        _itemLineRet.SetDataFromDB(dataReaderObject)
                        tmpBill.itemLineRetList.Add(_itemLineRet)
                    Loop
                    dataReaderObject.Close()
                    ' Cancelling during line loading returns False before any request reaches
                    ' QuickBooks.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                Next
            End If

            RaiseEvent StatusEvent("Database queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            Else
                'if gCancel is not true, loop to add the record to quickbooks
                gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
                gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
                gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

                For Each tmpBill As CreditCardCharge In creditCardChargeListToUpd
                    Try
                        ' The helpers read these globals: error records are tagged with
                        ' gIDKEYUpdating, and the refreshed row takes gUserData.
                        gIDKEYUpdating = tmpBill.TxnID
                        gUserData = tmpBill.UserData

                        'Deleting the records first and continue with the next add and mods
                        If tmpBill.Operation = "delete" Then DeleteRecords(tmpBill)
                        'Filtering the rest of the records
                        If tmpBill.Operation = "add" Then AddRecords(tmpBill, requestID)
                        If tmpBill.Operation = "update" Then ModRecords(tmpBill, requestID)
                        ' requestID advances once per record whether the record succeeds or fails,
                        ' so three records are sent with ids 1, 2 and 3. The delete path does not
                        ' use requestID.
                        requestID += 1
                    Catch ex As Exception
                        requestID += 1
                        glog.LogEntry(gError, "Error Updating QuickBooks CreditCardCharge table. TxnID:" & tmpBill.TxnID & ". " & ex.Message, gMyName)
                        NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                        ' The helpers catch their own exceptions, so this handler only sees
                        ' failures raised outside them. Continue For skips the cancel check for
                        ' that record.
                        Continue For
                    End Try
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                Next
                ' TraceUpdateSave runs only after the full loop completes, never on the cancel or
                ' exception paths.
                TraceUpdateSave(TableNameQB)
                Return True
            End If

        Catch ex As Exception
            ' An exception while reading can leave the shared reader open, so it is closed here
            ' before logging.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks CreditCardCharge table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a delete for the charge's TxnID and records the request/response pair. On success it
    ''' counts the deletion and, when gRefreshDatabase is set, removes the local header and child
    ''' rows. On failure it records the error and calls SetOperationFieldTxnID for the row.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempCreditCardCharge As CreditCardCharge)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
            Else
                'Deleting from QuickBooks
                DeleteTxnRecordFromQB(_tempCreditCardCharge.TxnID, TableNameQB)

                ' The pair is stored before the status is checked, so both lists get one entry for
                ' every delete that was sent. The stored response has any QuickBooks error text
                ' appended.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCreditCardCharge.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCreditCardCharge.TxnID, (gResponse & gResponseQBError)))
                If gStatusCode = "0" Then
                    gRecordDeleted += 1
                    RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                    'Generates the log and the record event
                    glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCreditCardCharge.TxnID, gMyName)
                    'Deleting on the database
                    If gRefreshDatabase Then
                        ' The local rows are removed only after QuickBooks confirmed the delete
                        ' with status "0".
                        DeleteTxnRecordFromDB(TableNameDB, _tempCreditCardCharge.TxnID, False)
                        'Create delete expenseLineRet for every CreditCardCharge
                        DeleteChildRecordFromDB("expenselineret", _tempCreditCardCharge.TxnID)
                        'Create delete itemLineRet for every CreditCardCharge
                        DeleteChildRecordFromDB("itemlineret", _tempCreditCardCharge.TxnID)
                        'Create delete itemGroupLineRet for every CreditCardCharge
                        DeleteChildRecordFromDB("itemgrouplineret", _tempCreditCardCharge.TxnID)
                        ' Item lines belonging to an item group are keyed by the group's TxnLineID
                        ' instead of the charge's TxnID, so they are deleted once per group.
                        For Each _itemGroupLineRet As ItemGroupLineRet In _tempCreditCardCharge.itemGroupLineRetList
                            DeleteChildRecordFromDB("itemlineret", _itemGroupLineRet.TxnLineID)
                        Next

                        glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCreditCardCharge.TxnID, gMyName)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    ' gStatusMessage from the delete reply becomes the error text, tagged with the
                    ' TxnID of the current record.
                    NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error deleting record. Table: CreditCardCharge. Record: " & _tempCreditCardCharge.TxnID & ". " & gStatusMessage, gMyName)
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)

                    RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. CreditCardCharge table. TxnID:" & _tempCreditCardCharge.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the charge with CheckBeforeSend_AddRq, where an empty string means it passed. It then
    ''' builds the header, body and footer into gXmlBuilder in that order, sends the request and
    ''' reads the reply attributes. On success with gRefreshDatabase set, the local rows are
    ''' replaced by the record QuickBooks returns.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempCreditCardCharge As CreditCardCharge, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
            Else
                Dim _checkBeforeSend As String = ""
                _checkBeforeSend = _tempCreditCardCharge.CheckBeforeSend_AddRq
                If _checkBeforeSend = "" Then
                    BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                    'Filling CreditCardCharge _tempCreditCardCharge
                    If _tempCreditCardCharge.BuildXml_AddRq <> "" Then Exit Sub
                    BuildXmlTableFooterAddRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest

                    GetAttributesFromAddRs(TableNameQB)


                    ' gOperationResult holds the QuickBooks error text when there is one, and
                    ' otherwise the status severity.
                    If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCreditCardCharge.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCreditCardCharge.TxnID, gResponse))
                    ' Both conditions must hold: an empty response counts as a failure even when
                    ' the severity is not "Error".
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded += 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                        If gRefreshDatabase Then
                            ' The reply is parsed into a fresh list. Its record carries the TxnID
                            ' that QuickBooks assigned, which is used from here on instead of the
                            ' local one.
                            creditCardChargeList = New List(Of CreditCardCharge)
                            WalkCreditCardChargeQueryRs(creditCardChargeList, gResponse, True, False)
                            ' The charge is in QuickBooks now; when the reply held no record, the row
                            ' kept under the local TxnID is marked so that it is not added again.
                            If creditCardChargeList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                            creditCardChargeList.First.UserData = gUserData
                            ' Rows stored under the local TxnID are removed before
                            ' SendResponseToDatabase writes the QuickBooks version. Then
                            ' SetOperationFieldTxnID is called with the new TxnID, after
                            ' gOperationResult has been set to "Added".
                            DeleteTxnRecordFromDB(TableNameDB, _tempCreditCardCharge.TxnID, False)
                            DeleteChildRecordFromDB("expenselineret", _tempCreditCardCharge.TxnID)
                            DeleteChildRecordFromDB("itemlineret", _tempCreditCardCharge.TxnID)
                            DeleteChildRecordFromDB("itemgrouplineret", _tempCreditCardCharge.TxnID)
                            For Each _itemGroupLineRet As ItemGroupLineRet In _tempCreditCardCharge.itemGroupLineRetList
                                DeleteChildRecordFromDB("itemlineret", _itemGroupLineRet.TxnLineID)
                            Next
                            RaiseEvent StatusEvent("Record deleted on the database...")
                            SendResponseToDatabase(creditCardChargeList)
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, creditCardChargeList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                        End If

                    Else
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error adding record. Table: CreditCardCharge. " & gStatusMessage, gMyName)
                        ' SetOperationFieldTxnID is called for the row under its local TxnID, as
                        ' in the other failure branches.
                        SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                Else
                    ' When validation fails, an empty request is paired with the validation
                    ' message, so the two lists stay aligned by TxnID.
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCreditCardCharge.TxnID, ""))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCreditCardCharge.TxnID, _checkBeforeSend))
                    glog.LogEntry(gError, "CreditCardCharge table. TxnID: " & _tempCreditCardCharge.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                    NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. CreditCardCharge table. TxnID:" & _tempCreditCardCharge.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as AddRecords, but sends a modify request and retries it while the
    ''' reply status is "3200". Each retry takes the EditSequence from the reply before resending.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempCreditCardCharge As CreditCardCharge, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
            Else
                Dim responseInside As String = ""
                Dim _checkBeforeSend As String = ""
                _checkBeforeSend = _tempCreditCardCharge.CheckBeforeSend_ModRq
                If _checkBeforeSend = "" Then

                    ' Each pass rebuilds the whole request from the header onward. When the status
                    ' is "3200", the reply is parsed and its EditSequence is copied onto the
                    ' charge, so the next pass sends that value. For example, a stored
                    ' EditSequence that yields "3200" is replaced by the value in the reply, and
                    ' the second pass sends the replacement.
                    Do
                        BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                        'Filling CreditCardCharge _tempCreditCardCharge
                        If _tempCreditCardCharge.BuildXml_ModRq <> "" Then Exit Sub
                        BuildXmlTableFooterModRq(TableNameQB)
                        gResponse = gXmlBuilder.NewSendRequest

                        GetAttributesFromModRs(TableNameQB)

                        If gStatusCode = "3200" Then
                            Dim _creditCardChargeList As New List(Of CreditCardCharge)
                            WalkCreditCardChargeQueryRs(_creditCardChargeList, gResponse, False, True)
                            _tempCreditCardCharge.EditSequence = _creditCardChargeList.First.EditSequence
                        End If
                    Loop While gStatusCode = "3200"


                    ' This is evaluated only after the loop ends, so it reflects the final reply.
                    If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCreditCardCharge.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCreditCardCharge.TxnID, gResponse))

                    If gStatusSeverity <> "Error" And gResponse <> "" Then

                        gRecordUpdated += 1
                        RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                        ' gOperationResult is set to "Updated" before the refresh calls, the same
                        ' way AddRecords sets "Added" before calling SetOperationFieldTxnID.
                        gOperationResult = "Updated"
                        If gRefreshDatabase Then
                            'Updating the mod record
                            creditCardChargeList = New List(Of CreditCardCharge)
                            ' The reply is parsed with the same flag pair used in the "3200"
                            ' branch. The first parsed record supplies the TxnID used below.
                            WalkCreditCardChargeQueryRs(creditCardChargeList, gResponse, False, True)
                            creditCardChargeList.First.UserData = gUserData
                            SendResponseToDatabase(creditCardChargeList)

                            SetOperationFieldTxnID(TableNameDB, creditCardChargeList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                        End If
                    Else
                        ' On failure, the error text comes from gStatusMessage of the last reply,
                        ' and SetOperationFieldTxnID is called for the row under its current
                        ' TxnID.
                        NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error modifying record. Table: CreditCardCharge. " & gStatusMessage, gMyName)
                        SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    End If
                Else
                    ' As in AddRecords, a validation failure stores an empty request alongside the
                    ' validation message, so the audit lists stay paired.
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCreditCardCharge.TxnID, ""))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCreditCardCharge.TxnID, _checkBeforeSend))
                    glog.LogEntry(gError, "CreditCardCharge table. TxnID: " & _tempCreditCardCharge.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                    NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. CreditCardCharge table. TxnID:" & _tempCreditCardCharge.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
