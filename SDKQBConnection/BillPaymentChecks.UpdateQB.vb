' Pushes pending BillPaymentCheck changes from the local database to QuickBooks, and removes from
' the database the bill payments that QuickBooks reports as deleted. UpdateQB loads the rows
' marked for update, add and delete into billPaymentCheckListToUpd and attaches their
' appliedtotxnret children. It then hands each row to DeleteRecords, AddRecords or ModRecords
' according to its Operation value. The methods share module-level state: dataReaderObject,
' gXmlBuilder, the status globals read after each request, and the request and response lists,
' whose entries are paired by TxnID. gCancel is polled between steps.
Imports xmlReqRs
Imports QBFC12Lib
Imports System.Xml
Imports System.IO
Imports Enumerations

Partial Public Class BillPaymentChecks


    ''' <summary>
    ''' Removes from the database each bill payment that QuickBooks lists as deleted, together with
    ''' its appliedtotxnret and linkedtxnret children. A status other than "0" from the
    ''' deleted-transaction query skips all of the work. Any exception stops processing of the
    ''' remaining deleted transactions and is logged and recorded with NewError.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            Dim lBillPaymentCheck As BillPaymentCheck
            Dim lAppliedToTxnRet As AppliedToTxnRet
            Dim lLinkedTxn As LinkedTxn
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.BillPaymentCheck)
            ' GetAttributesTxnDeleted sets gStatusCode from the reply, and only "0" lets the walk
            ' below fill gTxnDeletedRetList.
            Call GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                Dim lRecordDeleted = False
                For Each itemTxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                    lBillPaymentCheck = New BillPaymentCheck
                    lBillPaymentCheck.TxnID = itemTxnDeletedRet.TxnID
                    'Read AppliedTo Records
                    dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", lBillPaymentCheck.TxnID)
                    While dataReaderObject.Read
                        lAppliedToTxnRet = New AppliedToTxnRet
                        lAppliedToTxnRet.SetDataFromDB(dataReaderObject)
                        lBillPaymentCheck.appliedToTxnRetList.Add(lAppliedToTxnRet)
                    End While
                    ' The reader is closed before the next query because every read here reuses
                    ' the shared dataReaderObject.
                    dataReaderObject.Close()

                    'Read Linked Records
                    For Each lAppliedToTxnRet In (lBillPaymentCheck.appliedToTxnRetList)
                        ' linkedtxnret rows are keyed by each applied-to TxnID, so the
                        ' appliedtotxnret rows must be read before they are deleted below;
                        ' otherwise these children could no longer be found.
                        dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", lAppliedToTxnRet.TxnID)
                        While dataReaderObject.Read
                            lLinkedTxn = New LinkedTxn
                            lLinkedTxn.SetDataFromDB(dataReaderObject)
                            lAppliedToTxnRet.linkedTxnList.Add(lLinkedTxn)
                        End While
                        dataReaderObject.Close()
                    Next
                    'Delete Child Records
                    For Each lAppliedToTxnRet In (lBillPaymentCheck.appliedToTxnRetList)
                        ' Linked rows are deleted first while the in-memory applied-to list still
                        ' supplies their keys, then the applied-to rows, then the bill payment row
                        ' itself.
                        DeleteChildRecordFromDB("linkedtxnret", lAppliedToTxnRet.TxnID)
                    Next
                    DeleteChildRecordFromDB("appliedtotxnret", lBillPaymentCheck.TxnID)
                    DeleteTxnRecordFromDB(TableNameDB, itemTxnDeletedRet.TxnID, lRecordDeleted)
                    ' The log entry is written only when the flag handed to DeleteTxnRecordFromDB
                    ' comes back True.
                    If lRecordDeleted Then
                        glog.LogEntry(gInfo, CStr(itemTxnDeletedRet.PrintData), "TxnDeleted", False)
                    End If
                Next
            End If
        Catch ex As Exception
            ' dataReaderObject is shared, so a reader left open by an exception in mid-read would
            ' otherwise still be open for the next query.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB BillPaymentCheck table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once every queued row has been dispatched and TraceUpdateSave has run, and
    ''' False when an exception escapes the per-row handler. A cancel leaves through Exit Function,
    ''' which returns the Boolean default, False. An error on a single row is logged and skipped, so
    ''' the remaining rows still go to QuickBooks.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. BillPaymentCheck table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. BillPaymentCheck table.")
            gRecordSent = 0
            ' Request IDs start at 1 and rise by one per row on success and failure alike, so
            ' three queued rows get IDs 1, 2 and 3.
            Dim _requestID As Integer = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            ' Rows are queued in the order update, add, delete, and they are dispatched in that
            ' same order below.
            billPaymentCheckListToUpd = New List(Of BillPaymentCheck)

            'Read Records To Update
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A Nothing reader means no rows are pending for that operation, and the phase is
            ' skipped.
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim tmpBillPaymentCheck As New BillPaymentCheck
                    tmpBillPaymentCheck.SetDataFromDB(dataReaderObject)
                    billPaymentCheckListToUpd.Add(tmpBillPaymentCheck)
                End While
                dataReaderObject.Close()
            End If

            'Read Records To Add
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim _tempBillPaymentCheck As New BillPaymentCheck
                    _tempBillPaymentCheck.SetDataFromDB(dataReaderObject)
                    billPaymentCheckListToUpd.Add(_tempBillPaymentCheck)
                End While
                dataReaderObject.Close()
            End If

            'Read Records To Delete
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim tmpBillPaymentCheck As New BillPaymentCheck
                    tmpBillPaymentCheck.SetDataFromDB(dataReaderObject)
                    billPaymentCheckListToUpd.Add(tmpBillPaymentCheck)
                End While
                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            'Read Child Records
            For Each _tempBillPaymentCheck As BillPaymentCheck In billPaymentCheckListToUpd
                ' Only appliedtotxnret children are loaded here; DeleteRecords and AddRecords use
                ' this list to find the linkedtxnret rows to remove.
                dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", _tempBillPaymentCheck.TxnID)
                While dataReaderObject.Read
                    Dim lAppliedToTxnRet As New AppliedToTxnRet
                    lAppliedToTxnRet.SetDataFromDB(dataReaderObject)
                    _tempBillPaymentCheck.appliedToTxnRetList.Add(lAppliedToTxnRet)
                End While
                dataReaderObject.Close()
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If
            Next

            ' These per-table totals are the denominators of the RecordEvent progress, for example
            ' 2 of 5 deletes.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount


            'Update
            For Each _tempBillPaymentCheck As BillPaymentCheck In billPaymentCheckListToUpd
                Try
                    ' Both values are stored globally so that NewError calls inside the dispatched
                    ' methods report this TxnID, and so that AddRecords can put the UserData back
                    ' on the refreshed record.
                    gIDKEYUpdating = _tempBillPaymentCheck.TxnID
                    gUserData = _tempBillPaymentCheck.UserData
                    ' Operation must equal "delete", "add" or "update" exactly; any other value
                    ' sends nothing but still consumes a request ID.
                    If _tempBillPaymentCheck.Operation = "delete" Then
                        DeleteRecords(_tempBillPaymentCheck)
                    End If
                    If _tempBillPaymentCheck.Operation = "add" Then
                        AddRecords(_tempBillPaymentCheck, _requestID)
                    End If
                    If _tempBillPaymentCheck.Operation = "update" Then
                        ModRecords(_tempBillPaymentCheck, _requestID)
                    End If
                    _requestID = _requestID + 1
                Catch ex As Exception
                    ' The ID is incremented here too, so the next row never reuses this row's ID.
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks BillPaymentCheck table. TxnID:" & _tempBillPaymentCheck.TxnID & ". " + ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If
            Next

            Call TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks BillPaymentCheck table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a delete for one row's TxnID and records the request and the reply, with any
    ''' QuickBooks error text appended to the reply. On status "0" it counts the delete and, when
    ''' gRefreshDatabase is set, removes the local row and its children. On any other status the
    ''' failure is recorded and the row is passed to SetOperationFieldTxnID.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempBillPaymentCheck As BillPaymentCheck)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteTxnRecordFromQB(_tempBillPaymentCheck.TxnID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, gResponse & gResponseQBError))
            'Successful:  deleted
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempBillPaymentCheck.TxnID, gMyName, False)
                If gRefreshDatabase = True Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempBillPaymentCheck.TxnID, False)
                    ' The applied-to rows can be deleted before the linked ones because their
                    ' TxnIDs are already held in the appliedToTxnRetList that UpdateQB loaded.
                    DeleteChildRecordFromDB("appliedtotxnret", _tempBillPaymentCheck.TxnID)
                    For Each lAppliedToTxnRet As AppliedToTxnRet In _tempBillPaymentCheck.appliedToTxnRetList
                        DeleteChildRecordFromDB("linkedtxnret", lAppliedToTxnRet.TxnID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempBillPaymentCheck.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: BillPaymentCheck. Record: " & _tempBillPaymentCheck.TxnID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            ' Exceptions here are recorded and swallowed, so UpdateQB's per-row handler never sees
            ' them and moves on to the next row; AddRecords handles its exceptions the same way.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. BillPaymentCheck table. Record: " & _tempBillPaymentCheck.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Validates one row, builds and sends an add request under the given request ID, and on
    ''' success replaces the local row with the record QuickBooks returned. Validation and build
    ''' failures are recorded without a request being sent.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempBillPaymentCheck As BillPaymentCheck, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _xmlResponseResult As String = ""
            ' An empty string means the row passed the pre-send checks; any other text is the
            ' error message.
            _xmlResponseResult = _tempBillPaymentCheck.CheckBeforeSend_AddRq()
            If _xmlResponseResult = "" Then

                ' The header, body and footer must be built in this order on the shared
                ' gXmlBuilder before NewSendRequest sends the request.
                Call BuildXmlTableHeaderAddRq(TableNameQB, _requestID)


                ' A non-empty result from BuildXml_AddRq ends this add with no request sent. That
                ' text is recorded as the response; BuildXml_AddRq has logged and recorded the error.
                _xmlResponseResult = _tempBillPaymentCheck.BuildXml_AddRq
                If _xmlResponseResult <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, _xmlResponseResult))
                    RaiseEvent StatusEvent("Error parsing record from database...")
                    Exit Sub
                End If

                Call BuildXmlTableFooterAddRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest
                Call GetAttributesFromAddRs(TableNameQB)

                ' QuickBooks error text takes precedence over the severity as the operation
                ' result.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError 'Error in xml
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The request and reply are stored before the status is checked, so failed adds
                ' are traced too. The add counts as done only when the severity is not "Error" and
                ' a reply arrived.
                gRequestXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, gResponse))

                'Successful:  added
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase = True Then
                        ' The reply is parsed into a fresh list, which then holds the record as
                        ' QuickBooks returned it, including its TxnID.
                        billPaymentCheckList = New List(Of BillPaymentCheck)
                        ' First throws if the response parses to no records. That exception is
                        ' logged by the outer handler, and the local rows are kept.
                        WalkBillPaymentCheckQueryRs(billPaymentCheckList, gResponse, True, False)
                        ' The bill payment is in QuickBooks now; when the reply held no record, the row
                        ' kept under the local TxnID is marked so that it is not added again.
                        If billPaymentCheckList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                        billPaymentCheckList.First.UserData = gUserData
                        ' The local row and its children, keyed by the local TxnID, are removed
                        ' before SendResponseToDatabase writes the returned record, so the table
                        ' does not keep both copies.
                        DeleteTxnRecordFromDB(TableNameDB, _tempBillPaymentCheck.TxnID, False)
                        DeleteChildRecordFromDB("appliedtotxnret", _tempBillPaymentCheck.TxnID)
                        For Each lAppliedToTxnRet As AppliedToTxnRet In _tempBillPaymentCheck.appliedToTxnRetList
                            DeleteChildRecordFromDB("linkedtxnret", lAppliedToTxnRet.TxnID)
                        Next
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        SendResponseToDatabase(billPaymentCheckList)
                        gOperationResult = "Added"
                        ' This call uses the TxnID from the reply, because the row written just
                        ' above is keyed by it.
                        SetOperationFieldTxnID(TableNameDB, billPaymentCheckList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    'We found an error when adding.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: BillPaymentCheck. " + gStatusMessage, gMyName, False)
                    ' The row is passed to SetOperationFieldTxnID under its local TxnID, as on the
                    ' delete failure path.
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' No request was built, so an empty request string is paired with the validation
                ' message.
                gRequestXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, _xmlResponseResult))
                glog.LogEntry(gError, "BillPaymentCheck table. TxnID: " + _tempBillPaymentCheck.TxnID + ". Error . " + _xmlResponseResult, gMyName, False)
                NewError(TableNameQB, "AddRecords", _xmlResponseResult, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. BillPaymentCheck table. Record: " & _tempBillPaymentCheck.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
