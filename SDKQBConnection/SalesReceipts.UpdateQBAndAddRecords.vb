' Sends locally changed sales receipts to QuickBooks and, when the database is being refreshed,
' brings QuickBooks' own copy back into the local tables. UpdateQB gathers the header rows flagged
' for update, add and delete, attaches their line rows, and passes each receipt to ModRecords,
' AddRecords or DeleteRecords according to its Operation text. Every request and reply is kept in
' gRequestXmlList and gResponseXmlList, keyed by TxnID. Each reply is carried from the send to the
' checks after it in shared globals such as gResponse, gStatusCode, gStatusSeverity and
' gStatusMessage, so these must be read before the next request overwrites them.
' HandlesDeletedTxnFromQB works in the other direction: it removes local rows for receipts that
' QuickBooks reports as deleted.
Imports System.IO
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations
Partial Public Class SalesReceipts

    ''' <summary>
    ''' Queries QuickBooks for deleted sales receipts. Only when the status code is "0" does it
    ''' remove, for each TxnID, the line rows, then the line group rows, then the header row. An
    ''' exception anywhere ends the whole pass and is logged once.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            ' The query leaves its reply in shared state that GetAttributesTxnDeleted and
            ' WalkTxnDeletedRetQueryRs then read, so these calls must stay in this order.
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.SalesReceipt)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                Dim _fromTxnRecordConverted As Boolean = False
                For Each _tempTxnDeleted As TxnDeletedRet In gTxnDeletedRetList
                    DeleteChildRecordFromDB("salesreceiptlineret", _tempTxnDeleted.TxnID)
                    DeleteChildRecordFromDB("salesreceiptlinegroupret", _tempTxnDeleted.TxnID)
                    ' The flag passed to DeleteTxnRecordFromDB is what decides whether the deleted
                    ' transaction's data is written to the log.
                    DeleteTxnRecordFromDB(TableNameDB, _tempTxnDeleted.TxnID, _fromTxnRecordConverted)
                    If _fromTxnRecordConverted = True Then
                        glog.LogEntry(gInfo, _tempTxnDeleted.PrintData(), "TxnDeleted", False)
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB SalesReceipt table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True once every collected row has been tried. An error on a single row is logged and
    ''' the loop moves on, so only cancellation or a failure outside the per-row handling returns
    ''' False.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, $"Updating to QuickBooks. SalesReceipt table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. SalesReceipt table.")
            gRecordSent = 0
            Dim _qbOpRowCount As Integer = 1

            ' The request and reply lists start empty on each run, so the trace saved at the end
            ' holds only this run.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            salesReceiptListToUpd = New List(Of SalesReceipt)

            dataReaderObject = GetDataRecordsToUpdateByTableName($"{TableNameDB}")
            If dataReaderObject IsNot Nothing Then
                ' A new SalesReceipt is created after each Add. If one object were reused, every
                ' list entry would point to the same receipt, holding the last row read.
                Dim _tempSalesReceipt As New SalesReceipt
                While (dataReaderObject.Read)
                    _tempSalesReceipt.SetDataFromDB(dataReaderObject)
                    salesReceiptListToUpd.Add(_tempSalesReceipt)
                    _tempSalesReceipt = New SalesReceipt
                End While
                dataReaderObject.Close()
            End If

            ' Add rows are appended after the update rows, and delete rows come last. The dispatch
            ' loop below works through the list in this order.
            dataReaderObject = GetDataRecordsToAddByTableName($"{TableNameDB}")
            If dataReaderObject IsNot Nothing Then
                Dim _tempSalesReceipt As New SalesReceipt
                While (dataReaderObject.Read)
                    _tempSalesReceipt.SetDataFromDB(dataReaderObject)
                    salesReceiptListToUpd.Add(_tempSalesReceipt)
                    _tempSalesReceipt = New SalesReceipt
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName($"{TableNameDB}")
            If dataReaderObject IsNot Nothing Then
                Dim _tempSalesReceipt As New SalesReceipt
                While (dataReaderObject.Read)
                    _tempSalesReceipt.SetDataFromDB(dataReaderObject)
                    salesReceiptListToUpd.Add(_tempSalesReceipt)
                    _tempSalesReceipt = New SalesReceipt
                End While
                dataReaderObject.Close()
            End If

            ' Cancellation is checked before any request is sent, so cancelling at this point
            ' leaves QuickBooks unchanged.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            For Each _tempSalesReceipt As SalesReceipt In salesReceiptListToUpd

                ' The line rows stored under the receipt's TxnID are attached to it here, before
                ' any request for that receipt is built.
                dataReaderObject = GetDataRecordsByTableChildName("salesreceiptlineret", _tempSalesReceipt.TxnID)
                Dim _tempSalesReceiptLineRet As New SalesReceiptLineRet
                While (dataReaderObject.Read)
                    _tempSalesReceiptLineRet.SetDataFromDB(dataReaderObject)
                    _tempSalesReceipt.salesReceiptLineRetList.Add(_tempSalesReceiptLineRet)
                    _tempSalesReceiptLineRet = New SalesReceiptLineRet
                End While
                dataReaderObject.Close()

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' These totals come from the current table's entry and serve as the denominators that
            ' RecordEvent reports next to the running counts.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            For Each _tempSalesReceipt As SalesReceipt In salesReceiptListToUpd
                Try
                    ' These globals are read later: gIDKEYUpdating by the error reports, and
                    ' gUserData when AddRecords refreshes a receipt.
                    gIDKEYUpdating = _tempSalesReceipt.TxnID
                    gUserData = _tempSalesReceipt.UserData
                    ' Operation must match "delete", "add" or "update" exactly. A row with any
                    ' other value sends nothing, but it still uses up a request number.
                    If _tempSalesReceipt.Operation = "delete" Then
                        DeleteRecords(_tempSalesReceipt)
                    End If
                    If _tempSalesReceipt.Operation = "add" Then
                        AddRecords(_tempSalesReceipt, _qbOpRowCount)
                    End If
                    If _tempSalesReceipt.Operation = "update" Then
                        ModRecords(_tempSalesReceipt, _qbOpRowCount)
                    End If
                    ' The counter goes up on success and in the Catch alike, so each row keeps its
                    ' own request ID. For example, the third row always gets 3, whatever happened
                    ' to the first two.
                    _qbOpRowCount = _qbOpRowCount + 1
                Catch ex As Exception
                    _qbOpRowCount = _qbOpRowCount + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks SalesReceipt table. TxnID:" & _tempSalesReceipt.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            ' Closes a reader that was left open when a failure happened part-way through reading.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then
                dataReaderObject.Close()
            End If
            glog.LogEntry(gError, "Error Updating QuickBooks SalesReceipt table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one receipt in QuickBooks by TxnID. On success it removes the local rows only when
    ''' gRefreshDatabase is set. On failure it records the error and marks the row through
    ''' SetOperationFieldTxnID.
    ''' </summary>
    Private Sub DeleteRecords(_tempSalesReceipt As SalesReceipt)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteTxnRecordFromQB(_tempSalesReceipt.TxnID, TableNameQB)

            ' The request and reply are recorded before the status is checked, so failed deletes
            ' also appear in the trace. The reply text has any QuickBooks error text appended to
            ' it.
            gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gResponse & gResponseQBError))
            ' Success here means status code "0", unlike AddRecords, which tests the severity and
            ' a non-empty reply.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, $"Record deleted on QuickBooks: " & _tempSalesReceipt.TxnID, gMyName, False)
                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempSalesReceipt.TxnID)
                    DeleteChildRecordFromDB("salesreceiptlineret", _tempSalesReceipt.TxnID)
                    DeleteChildRecordFromDB("salesreceiptlinegroupret", _tempSalesReceipt.TxnID)
                    ' The header and the rows under its TxnID are removed first. Lines that belong
                    ' to a group are stored under the group's TxnLineID, so each group is then
                    ' cleared separately.
                    For Each _tempSalesReceiptLineGroupRet As SalesReceiptLineGroupRet In _tempSalesReceipt.salesReceiptLineGroupRetList
                        DeleteChildRecordFromDB("salesreceiptlineret", _tempSalesReceiptLineGroupRet.TxnLineID)
                    Next
                    glog.LogEntry(gInfo, $"Record deleted on the database: " & _tempSalesReceipt.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, $"Error deleting record. Table: SalesReceipt. Record: " & _tempSalesReceipt.TxnID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. SalesReceipt table. TxnID:" & _tempSalesReceipt.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one receipt. It checks the receipt, builds and sends the add request, and reads the new
    ''' TxnID from the reply. It then sends one DataExt modify request per custom field. With
    ''' gRefreshDatabase set, it re-queries the receipt and replaces the local rows with QuickBooks'
    ''' copy.
    ''' </summary>
    Private Sub AddRecords(_tempSalesReceipt As SalesReceipt, _requestID As Integer)
        Try
            Dim _TxnID As String = ""
            Dim _strResponse As String = ""
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' An empty string means the receipt passed its pre-send check. Any other text is the
            ' reason it cannot be sent.
            _strResponse = _tempSalesReceipt.CheckBeforeSend_AddRq()

            If _strResponse = "" Then

                ' The request number comes from the row counter in UpdateQB, so it matches the
                ' row's position in the list.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                Dim _strErrorRq As String = _tempSalesReceipt.BuildXml_AddRq()

                ' The footer is written and the request sent only when BuildXml_AddRq returns an
                ' empty string. Any other result leaves this receipt unsent, and nothing else is
                ' done for it.
                If _strErrorRq = "" Then
                    BuildXmlTableFooterAddRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromAddRs(TableNameQB)
                    ' gOperationResult holds the QuickBooks error text when there is any.
                    ' Otherwise it holds the severity.
                    If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gResponse))

                    ' Both conditions are needed: a reply with no "Error" severity but an empty
                    ' body is not treated as an add.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded = gRecordAdded + 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                        salesReceiptList = New List(Of SalesReceipt)
                        WalkSalesReceiptQueryRs(salesReceiptList, gResponse, True, False)
                        ' The new TxnID is taken from the first receipt in the reply. An empty
                        ' list makes First throw, which the outer Catch logs as an add error even
                        ' though the request was already sent.
                        _TxnID = salesReceiptList.First.TxnID

                        ' The fifteen custom field values are gathered into gCustomFieldList for
                        ' the loop below.
                        CustomFieldsListMaker(_tempSalesReceipt.CustomField1, _tempSalesReceipt.CustomField2, _tempSalesReceipt.CustomField3, _tempSalesReceipt.CustomField4, _tempSalesReceipt.CustomField5, _tempSalesReceipt.CustomField6, _tempSalesReceipt.CustomField7, _tempSalesReceipt.CustomField8, _tempSalesReceipt.CustomField9, _tempSalesReceipt.CustomField10, _tempSalesReceipt.CustomField11, _tempSalesReceipt.CustomField12, _tempSalesReceipt.CustomField13, _tempSalesReceipt.CustomField14, _tempSalesReceipt.CustomField15)

                        Dim _BuildDataExtModReturn As Boolean
                        ' _RqNum goes up only after a request is built or an exception is caught.
                        ' A skipped field does not use up a number: if field 1 is skipped and
                        ' field 2 is sent, field 2 goes out as request 0.
                        Dim _RqNum As Integer = 0
                        For Each _tempCustomField As String In gCustomFieldList
                            Try
                                BuildXmlTableHeaderModRq("DataExt", _RqNum)
                                _BuildDataExtModReturn = BuildDataExtMod(_tempCustomField, _RqNum, "", "", "", TableNameQB, _TxnID, "")

                                If _BuildDataExtModReturn = False Then

                                    Continue For
                                End If
                                BuildXmlTableFooterModRq("DataExt")
                                gResponse = gXmlBuilder.NewSendRequest()
                                GetAttributesFromModRs("DataExt")


                                ' A failed custom field is reported and the loop goes on to the
                                ' next one. The receipt that was already added stays in
                                ' QuickBooks.
                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _tempCustomField, gIDKEYUpdating, Nothing)
                                    glog.LogEntry(gError, $"Error modifying record. Table: SalesReceipt. " & gStatusMessage & ". Custom Field: " & _tempCustomField, gMyName, False)
                                End If

                                gRequestXmlList.Add(Tuple.Create(_TxnID, gXmlBuilder.GetXmlRequest()))
                                gResponseXmlList.Add(Tuple.Create(_TxnID, gResponse & gResponseQBError))

                                _RqNum = _RqNum + 1
                            Catch ex As Exception
                                NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & _tempCustomField, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, $"Error modifying record. Table: SalesReceipt. " & ex.Message & ". Custom Field: " & _tempCustomField, gMyName, False)
                                _RqNum = _RqNum + 1
                                Continue For
                            End Try
                        Next
                        If gRefreshDatabase Then
                            ' Re-queries the receipt under its new TxnID to get the full record as
                            ' QuickBooks stored it.
                            SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesReceipt, _TxnID)
                            GetAttributes(TableNameQB)

                            If gStatusSeverity <> "Error" And gResponse <> "" Then
                                salesReceiptList = New List(Of SalesReceipt)
                                WalkSalesReceiptQueryRs(salesReceiptList, gResponse, False, False)
                                ' The user data read from the local row is carried over, so it is
                                ' not lost when the rows are rewritten.
                                salesReceiptList.First.UserData = gUserData
                                ' QuickBooks assigns the TxnID on add, so the local header, line
                                ' and group rows still sit under the local TxnID. They are removed
                                ' only once the refresh has returned QuickBooks' copy, which is
                                ' written under the new TxnID.
                                DeleteTxnRecordFromDB(TableNameDB, _tempSalesReceipt.TxnID)
                                DeleteChildRecordFromDB("salesreceiptlineret", _tempSalesReceipt.TxnID)
                                DeleteChildRecordFromDB("salesreceiptlinegroupret", _tempSalesReceipt.TxnID)
                                For Each _tempSalesReceiptLineGroupRet As SalesReceiptLineGroupRet In _tempSalesReceipt.salesReceiptLineGroupRetList
                                    DeleteChildRecordFromDB("salesreceiptlineret", _tempSalesReceiptLineGroupRet.TxnLineID)
                                Next
                                RaiseEvent StatusEvent("Record deleted on the database...")
                                ' Writes QuickBooks' copy, which is then marked under its new
                                ' TxnID.
                                SendResponseToDatabase(salesReceiptList)
                                gOperationResult = "Added"
                                SetOperationFieldTxnID(TableNameDB, salesReceiptList.First.TxnID)
                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else
                                ' This exact message gets an extra warning before the general
                                ' error is logged.
                                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                    glog.LogEntry(gWarning, "SalesReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                                End If
                                glog.LogEntry(gError, "Error Populating " & " SalesReceipt " & "  Table. " & gStatusMessage, gMyName, False)
                                NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating, Nothing)
                                ' The receipt is in QuickBooks now; the row kept under the local
                                ' TxnID is marked so that it is not added again.
                                SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                            End If
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If
                    Else
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, $"Error adding record. Table: SalesReceipt. " & gStatusMessage, gMyName, False)
                        ' A rejected add leaves the local rows under their own TxnID and marks
                        ' them.
                        SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                End If
            Else
                ' An empty request is recorded next to the check message, so rows that fail the
                ' check still appear in the trace.
                gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, _strResponse))

                glog.LogEntry(gError, "SalesReceipt table. TxnID: " & _tempSalesReceipt.TxnID & ". Error . " & _strResponse, gMyName, False)
                NewError(TableNameQB, "AddRecords", _strResponse, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. SalesReceipt table. TxnID:" & _tempSalesReceipt.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
