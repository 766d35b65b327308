' Pushes pending item receipt changes from the local database to QuickBooks and, when
' gRefreshDatabase is set, writes QuickBooks' results back to the database. UpdateQB gathers the
' rows marked for update, add or delete into itemReceiptListToUpd and loads each receipt's linked
' transaction, expense line and item line children by TxnID. It then dispatches on each receipt's
' Operation field to DeleteRecords, AddRecords or ModRecords. Every request and response is
' appended to gRequestXmlList and gResponseXmlList, keyed by TxnID, and progress goes out through
' StatusEvent and RecordEvent. Results pass between helpers through globals such as gResponse,
' gStatusCode and gStatusSeverity, so each send's outcome must be read before the next send
' overwrites them.
Imports System.Data.SqlClient
Imports Enumerations
Imports System.Math
Imports MySql.Data
Imports Oracle.ManagedDataAccess

Partial Public Class ItemReceipts

#Region "UpdateQB"
    ''' <summary>
    ''' Returns True once the loop has tried every receipt, even when some failed, because
    ''' per-receipt exceptions are logged and skipped. It returns False on cancellation or on an
    ''' exception outside that loop.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        'Starts to update to Quickbooks
        Try
            ' count is passed as the request ID to AddRecords and ModRecords and rises once per
            ' receipt, failed or not. For a list holding an update, an add and then a delete, the
            ' update is sent with 1 and the add with 2.
            Dim count As Integer
            glog.LogEntry(gInfo, "Updating to QuickBooks. " & "ItemReceipt table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. " & "ItemReceipt table.")
            gRecordSent = 0
            count = 1

            ' Fresh lists per run keep request and response XML from an earlier run out of this
            ' table's log.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))


            ' All three queries feed this one list, so receipts are processed with updates first,
            ' then adds, then deletes.
            itemReceiptListToUpd = New List(Of ItemReceipt)
            'Updating Records
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A Nothing reader is skipped, leaving the list without rows of that kind.
            If Not dataReaderObject Is Nothing Then

                While dataReaderObject.Read()
                    Dim o As New ItemReceipt()
                    o.SetDataFromDB(dataReaderObject)
                    itemReceiptListToUpd.Add(o)
                End While

                ' The reader is closed before dataReaderObject is reassigned, so the previous
                ' reader is not left open.
                dataReaderObject.Close()

            End If

            'Adding new Records
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then

                While dataReaderObject.Read()
                    Dim o As New ItemReceipt()
                    o.SetDataFromDB(dataReaderObject)
                    itemReceiptListToUpd.Add(o)
                End While

                dataReaderObject.Close()

            End If

            'Deleting Records
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then

                While dataReaderObject.Read()
                    Dim o As New ItemReceipt()
                    o.SetDataFromDB(dataReaderObject)
                    itemReceiptListToUpd.Add(o)
                End While

                dataReaderObject.Close()

            End If
            ' A cancel at this point stops the run before any child rows are read or anything is
            ' sent.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' Now we read all children of the list
            For Each receipt In itemReceiptListToUpd

                'Get Linked TXN
                dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", receipt.TxnID)
                ' Children are attached to the receipt object by its TxnID, so the whole
                ' transaction is in hand when its operation runs.
                While dataReaderObject.Read()
                    Dim o As New LinkedTxn()
                    o.SetDataFromDB(dataReaderObject)
                    receipt.linkedTxnList.Add(o)
                End While

                dataReaderObject.Close()

                'Get Expense line ret
                dataReaderObject = GetDataRecordsByTableChildName("expenselineret", receipt.TxnID)
                While dataReaderObject.Read()
                    Dim o As New ExpenseLineRet()
                    o.SetDataFromDB(dataReaderObject)
                    receipt.expenseLineRetList.Add(o)
                End While

                dataReaderObject.Close()

                'Get Item line ret
                dataReaderObject = GetDataRecordsByTableChildName("itemlineret", receipt.TxnID)
                While dataReaderObject.Read()
                    Dim o As New ItemLineRet()
                    o.SetDataFromDB(dataReaderObject)
                    receipt.itemLineRetList.Add(o)
                End While

                dataReaderObject.Close()

                ' Checked once per receipt, so a cancel takes effect between receipts rather than
                ' in the middle of one.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next
            ' These totals come from the table list entry for gCurrentTableNameDB and serve as the
            ' second argument of RecordEvent, giving progress such as 3 of 10 deleted.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            For Each receipt In itemReceiptListToUpd
                Try
                    ' gIDKEYUpdating is what the helpers pass to NewError, so each error is tied
                    ' to this receipt; gUserData is copied onto the refreshed record in
                    ' AddRecords.
                    gIDKEYUpdating = receipt.TxnID
                    gUserData = receipt.UserData
                    ' Operation is compared as exact lowercase text; a receipt with any other
                    ' value sends nothing but still advances count.
                    If receipt.Operation = "delete" Then
                        DeleteRecords(receipt)
                    End If
                    If receipt.Operation = "add" Then
                        AddRecords(receipt, count)
                    End If
                    If receipt.Operation = "update" Then
                        ModRecords(receipt, count)
                    End If

                    count += 1
                Catch ex As Exception

                    count += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks " & TableNameQB & " table. " & "TxnID:" & receipt.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For

                End Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' Reached only when the loop finishes; a cancelled run returns early and skips this
            ' trace.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
' An exception thrown while a reader was in use would otherwise leave it open.
If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()

            glog.LogEntry(gError, "Error Updating QuickBooks ItemReceipt table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try

    End Function
#End Region

#Region "AddRecord"
    ''' <summary>
    ''' Sends a delete for the receipt's TxnID, logs the exchange, and on success counts it and,
    ''' when refreshing, removes the local rows. Exceptions are caught here, so UpdateQB's
    ''' per-receipt catch does not see them.
    ''' </summary>
    Private Sub DeleteRecords(_tempItemReceipt As ItemReceipt)


        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            DeleteTxnRecordFromQB(_tempItemReceipt.TxnID, TableNameQB)

            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, gXmlBuilder.GetXmlRequest))
            ' gResponseQBError is appended so the logged response also carries any QuickBooks
            ' error text.
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, gResponse + gResponseQBError))

            ' A gStatusCode of "0" after the delete call counts as success; any other code takes
            ' the error branch.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemReceipt.TxnID, gMyName, False)


                If gRefreshDatabase Then
                    ' The header row and every child table are cleared for the TxnID; item lines
                    ' under a group line are keyed by the group's TxnLineID, so they are removed
                    ' in a separate pass.
                    DeleteTxnRecordFromDB(TableNameDB, _tempItemReceipt.TxnID, False)
                    DeleteChildRecordFromDB("linkedtxnret", _tempItemReceipt.TxnID)
                    DeleteChildRecordFromDB("expenselineret", _tempItemReceipt.TxnID)
                    DeleteChildRecordFromDB("itemlineret", _tempItemReceipt.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", _tempItemReceipt.TxnID)
                    For Each Linegroup In _tempItemReceipt.itemGroupLineRetList
                        DeleteChildRecordFromDB("itemlineret", Linegroup.TxnLineID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemReceipt.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If

            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: ItemReceipt. " & "Record: " & _tempItemReceipt.TxnID & ". " & gStatusMessage, gMyName, False)
                ' The local row is marked through SetOperationFieldTxnID, as in the other failure
                ' paths.
                SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")

            End If

        Catch ex As Exception

            glog.LogEntry(gError, "Error deleting record from QuickBooks. " & "ItemReceipt table. " &
            "TxnID:" & _tempItemReceipt.TxnID & ". " &
            ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)


        End Try

    End Sub
    ''' <summary>
    ''' Checks the receipt, builds and sends an add request with _requestID in its header, reads the
    ''' TxnID QuickBooks assigns, sends any custom fields as DataExt modifications against that
    ''' TxnID, and when refreshing replaces the local rows with the record QuickBooks returns.
    ''' Exceptions are logged here, not rethrown.
    ''' </summary>
    Private Sub AddRecords(_tempItemReceipt As ItemReceipt, _requestID As Integer)

        Dim _IDKEY As String
        Dim _PreviousIDKEY As String
        Dim _checkBeforeSend As String
        _IDKEY = ""
        _PreviousIDKEY = ""

        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            ' An empty result means the record passed the pre-send check; any other text is the
            ' error message recorded in the Else branch below.
            _checkBeforeSend = _tempItemReceipt.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result ends the add here, with nothing sent. BuildXml_AddRq has
                ' already logged and recorded the error.
                If _tempItemReceipt.BuildXml_AddRq <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' The assembled request is sent and the raw response text is kept in gResponse for
                ' parsing and logging.
                gResponse = gXmlBuilder.NewSendRequest


                'Get the result code
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult holds the QuickBooks error text when there is one, otherwise
                ' the status severity.
                If Not gResponseQBError = "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, gResponse))

                ' An empty response is treated as a failure even when the severity is not "Error".
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    ' The add response is parsed into a new list, and its first record's TxnID is
                    ' the key QuickBooks assigned; an empty list makes First throw, which the
                    ' outer catch logs.
                    itemReceiptList = New List(Of ItemReceipt)
                    WalkItemReceiptQueryRs(itemReceiptList, gResponse, True, False)
                    _IDKEY = itemReceiptList.First.TxnID

                    CustomFieldsListMaker(_tempItemReceipt.CustomField1, _tempItemReceipt.CustomField2, _tempItemReceipt.CustomField3, _tempItemReceipt.CustomField4, _tempItemReceipt.CustomField5, _tempItemReceipt.CustomField6, _tempItemReceipt.CustomField7, _tempItemReceipt.CustomField8, _tempItemReceipt.CustomField9, _tempItemReceipt.CustomField10, _tempItemReceipt.CustomField11, _tempItemReceipt.CustomField12, _tempItemReceipt.CustomField13, _tempItemReceipt.CustomField14, _tempItemReceipt.CustomField15)
                    ' customFieldNumber counts the entries of gCustomFieldList 1, 2, 3 in order
                    ' and is used as both the request ID and the field number for BuildDataExtMod.
                    Dim customFieldNumber As Integer = 0
                    For Each customField As String In gCustomFieldList
                        Try
                            customFieldNumber += 1
                            BuildXmlTableHeaderModRq("DataExt", customFieldNumber)
                            ' When BuildDataExtMod returns False the field is skipped without a
                            ' send; the counter has already advanced, so the next field keeps its
                            ' own number.
                            If Not BuildDataExtMod(customField, customFieldNumber, "", "", "", TableNameQB, _IDKEY, "") Then
                                Continue For
                            End If

                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest
                            GetAttributesFromModRs("DataExt")
                            ' A failed custom field is logged but does not undo the add, which
                            ' QuickBooks has already accepted.
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customField, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, "Error modifying record. Table: ItemReceipt. " & gStatusMessage & ". Custom Field: " & customField, gMyName, False)
                            End If

                            ' Custom field exchanges are logged under the new QuickBooks TxnID
                            ' rather than the local one.
                            gRequestXmlList.Add(Tuple.Create(Of String, String)(_IDKEY, gXmlBuilder.GetXmlRequest))
                            gResponseXmlList.Add(Tuple.Create(Of String, String)(_IDKEY, gResponse + gResponseQBError))


                        Catch ex As Exception
                            NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & customField, gIDKEYUpdating, Nothing)
                            glog.LogEntry(gError, "Error modifying record. Table: ItemReceipt. " & ex.Message & ". Custom Field: " & customField, gMyName, False)
                        End Try

                    Next
                    If gRefreshDatabase Then
                        ' The new record is queried back by its QuickBooks TxnID, so the database
                        ' receives the record as QuickBooks holds it.
                        SendRequestToQB_TxnID(TableNameQB, qbTableName.ItemReceipt, _IDKEY)
                        GetAttributes(TableNameQB)

                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            itemReceiptList = New List(Of ItemReceipt)
                            WalkItemReceiptQueryRs(itemReceiptList, gResponse, False, False)
                            ' UserData is read from the local row, not from QuickBooks, so it is
                            ' carried over from the receipt being sent.
                            itemReceiptList.First.UserData = gUserData

                            ' The local rows are removed only now that QuickBooks has returned the
                            ' record, which is written back under the TxnID that QuickBooks assigned.
                            DeleteTxnRecordFromDB(TableNameDB, _tempItemReceipt.TxnID, False)
                            DeleteChildRecordFromDB("linkedtxnret", _tempItemReceipt.TxnID)
                            DeleteChildRecordFromDB("expenselineret", _tempItemReceipt.TxnID)
                            DeleteChildRecordFromDB("itemlineret", _tempItemReceipt.TxnID)
                            DeleteChildRecordFromDB("itemgrouplineret", _tempItemReceipt.TxnID)
                            For Each Linegroup In _tempItemReceipt.itemGroupLineRetList
                                DeleteChildRecordFromDB("itemlineret", Linegroup.TxnLineID)
                            Next
                            RaiseEvent StatusEvent("Record deleted on the database...")

                            'Populating tables in database
                            SendResponseToDatabase(itemReceiptList)
                            gOperationResult = "Added"
                            ' The marking is done under the new TxnID, because the rows under the
                            ' local TxnID were removed above.
                            SetOperationFieldTxnID(TableNameDB, itemReceiptList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")

                        Else
                            ' The extra warning is written only when the status message matches
                            ' this text exactly; the error below is logged either way.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, TableNameQB & " is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Populating " & " " & TableNameQB & "  " & " Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating, Nothing)
                            ' The receipt is in QuickBooks now; the row kept under the local TxnID
                            ' is marked so that it is not added again.
                            SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                        End If
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If

                Else

                    ' QuickBooks rejected the add or returned nothing, so no TxnID exists and no
                    ' custom fields are sent.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: ItemReceipt. " & gStatusMessage, gMyName, False)

                    SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")


                End If
            Else
                ' A receipt that fails the pre-send check still gets a log entry pair: an empty
                ' request and the check's message as the response.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemReceipt table. TxnID: " & _tempItemReceipt.TxnID & ". " & "Error . " & _checkBeforeSend, gMyName, False)
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")


            End If

        Catch ex As Exception

            ' Any exception, including one from parsing the response, is logged with the local
            ' TxnID and recorded through NewError.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. " & "ItemReceipt table. " &
                       "TxnID:" & _tempItemReceipt.TxnID & ". " &
                       ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)

        End Try

    End Sub
#End Region


#Region "Events"
#End Region

End Class
