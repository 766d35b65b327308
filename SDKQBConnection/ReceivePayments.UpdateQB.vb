Imports Enumerations
Imports System.Data.SqlClient

Partial Public Class ReceivePayments

    'QB object name

    Private Sub HandlesDeletedTxnFromQB()
        Dim blnIsDeleted As Boolean
        Try


            Call SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.ReceivePayment)
            Call GetAttributesTxnDeleted()
            ' Status "0" is success. On any other status, no deleted transactions are walked and
            ' no local rows change.
            If gStatusCode = "0" Then


                Call WalkTxnDeletedRetQueryRs()

                blnIsDeleted = False
                For Each txnDeleted In gTxnDeletedRetList
                    Dim tempReceivePayment As New ReceivePayment
                    tempReceivePayment.TxnID = txnDeleted.TxnID
                    ' Child rows must be read before anything is deleted. The linkedtxnret rows
                    ' can only be found through the TxnIDs of the appliedtotxnret rows.
                    dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", tempReceivePayment.TxnID)
                    Do While dataReaderObject.Read
                        Dim tempAppliedToTxnRet As New AppliedToTxnRet
                        tempAppliedToTxnRet.SetDataFromDB(dataReaderObject)
                        tempReceivePayment.appliedToTxnRetList.Add(tempAppliedToTxnRet)
                    Loop
                    dataReaderObject.Close()

                    For Each appliedToTxnRet As AppliedToTxnRet In tempReceivePayment.appliedToTxnRetList
                        dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", appliedToTxnRet.TxnID)
                        Do While dataReaderObject.Read
                            Dim tempLinkedtxnret As New LinkedTxn
                            tempLinkedtxnret.SetDataFromDB(dataReaderObject)
                            appliedToTxnRet.linkedTxnList.Add(tempLinkedtxnret)
                        Loop
                        dataReaderObject.Close()
                    Next

                    ' Deletion runs from the deepest level up: linked rows, then applied rows,
                    ' then the payment itself.
                    For Each appliedToTxnRet As AppliedToTxnRet In tempReceivePayment.appliedToTxnRetList
                        DeleteChildRecordFromDB("linkedtxnret", appliedToTxnRet.TxnID)
                    Next
                    DeleteChildRecordFromDB("appliedtotxnret", tempReceivePayment.TxnID)

                    DeleteTxnRecordFromDB(TableNameDB, txnDeleted.TxnID, blnIsDeleted)
                    ' Only rows that DeleteTxnRecordFromDB reports as removed are logged. A
                    ' QuickBooks deletion with no local row leaves no entry.
                    If blnIsDeleted Then
                        glog.LogEntry(gInfo, txnDeleted.PrintData, "TxnDeleted")
                    End If
                Next
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB ReceivePayment table. " & ex.Message)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try
    End Sub

    Public Function UpdateQB() As Boolean
        Try
            ' Write the event log
            glog.LogEntry(gInfo, "Updating to QuickBooks. " & TableNameQB & " table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. " & TableNameQB & " table.")

            'Initialize record counter
            gRecordSent = 0
            Dim _requestID As Integer = 1

            gResponseXmlList = New List(Of Tuple(Of String, String))

            'We want to store the request xml in cache
            gRequestXmlList = New List(Of Tuple(Of String, String))

            ' We create the ToBeAdded Collection
            receivePaymentListToUpd = New List(Of ReceivePayment)

            RaiseEvent StatusEvent("Querying database...")
            ' Cancel is checked between each phase and after each record. Records already sent
            ' stay sent, and TraceUpdateSave is skipped.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' We populate the toBeUpdated Collection (records to be updated in QuickBooks.)
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject Is Nothing Then
            Else
                Do While dataReaderObject.Read
                    Dim tempReceivePayment As New ReceivePayment
                    tempReceivePayment.SetDataFromDB(dataReaderObject)
                    receivePaymentListToUpd.Add(tempReceivePayment)
                Loop
                dataReaderObject.Close()
            End If

            ' We populate the toBeAdded Collection (records to be added in QuickBooks.)
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject Is Nothing Then
            Else
                Do While dataReaderObject.Read
                    Dim tempReceivePayment As New ReceivePayment
                    tempReceivePayment.SetDataFromDB(dataReaderObject)
                    receivePaymentListToUpd.Add(tempReceivePayment)
                Loop
                dataReaderObject.Close()
            End If

            ' We populate the toBeDeleted Collection (records to be deleted in QuickBooks. Records have been marked previously as delete.)
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject Is Nothing Then
            Else
                Do While dataReaderObject.Read
                    Dim tempReceivePayment As New ReceivePayment
                    tempReceivePayment.SetDataFromDB(dataReaderObject)
                    receivePaymentListToUpd.Add(tempReceivePayment)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Applied-to rows are loaded for every record, deletes included. AddRecords needs them
            ' to find linked rows to remove after a refresh.
            For Each tempReceivePayment In receivePaymentListToUpd
                dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", tempReceivePayment.TxnID)

                Do While dataReaderObject.Read
                    Dim tempAppliedToTxnRet As New AppliedToTxnRet

                    tempAppliedToTxnRet.SetDataFromDB(dataReaderObject)


                    tempReceivePayment.appliedToTxnRetList.Add(tempAppliedToTxnRet)
                Loop
                dataReaderObject.Close()

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            RaiseEvent StatusEvent("Database queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' These totals come from the table counts, not from the list, and serve as the
            ' denominator in RecordEvent progress.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            ' for each record in the list we send the record to QuickBooks
            ' The updates are sent one by one, because we want to update the idkey associated with the record.
            For Each tempReceivePayment In receivePaymentListToUpd
                ' A failure on one record is logged against its TxnID, and the loop moves on to
                ' the next record instead of ending the whole table.
                Try

                    ' These globals carry the current record's key and UserData into AddRecords
                    ' and ModRecords and into their error entries.
                    gIDKEYUpdating = tempReceivePayment.TxnID
                    gUserData = tempReceivePayment.UserData
                    ' We build the RequestXML and we send it, one row at a time
                    ' QuickBooks only allows to send one update in every request
                    ' We then update the table with the data obtained in the response xml QuickBooks sends to us.

                    ' Deleted records in the database
                    If tempReceivePayment.Operation = "delete" Then
                        DeleteRecords(tempReceivePayment)
                    End If

                    ' New records in the database
                    If tempReceivePayment.Operation = "add" Then
                        AddRecords(tempReceivePayment, _requestID)
                    End If

                    ' Modified records in the database
                    If tempReceivePayment.Operation = "update" Then
                        ModRecords(tempReceivePayment, _requestID)
                    End If
                    _requestID += 1

                Catch ex As Exception
                    ' The request id still advances after a failure, so every request in this run
                    ' gets a distinct id. Example: a failure on the second record still leaves the
                    ' third sent as id 3.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks " & TableNameQB & " table. TxnID:" & _
                            tempReceivePayment.TxnID & ". " & ex.Message)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' This is reached only when the loop finishes without a cancel.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks " & TableNameQB & " table. " & ex.Message)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    Private Sub AddRecords(_tempReceivePayment As ReceivePayment, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _errMsg As String = ""
            _errMsg = _tempReceivePayment.CheckBeforeSend_AddRq()
            If _errMsg = "" Then
                ' For adding a ReceivePayment We can only send one ReceivePayment.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq ends this record without sending it or
                ' caching its request and response.
                If _tempReceivePayment.BuildXml_AddRq() <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' Send the request and get the response from QuickBooks
                gResponse = gXmlBuilder.NewSendRequest

                GetAttributesFromAddRs(TableNameQB)
                ' The QuickBooks error text, when present, is kept in preference to the bare
                ' severity.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' Request and response XML are cached per TxnID so each exchange can be traced
                ' after the run.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gResponse))

                ' We add the record to the database
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The record is inserted back from the response obtained from QuickBooks 
                        ' to the database.
                        receivePaymentList = New List(Of ReceivePayment)
                        WalkReceivePaymentQueryRs(receivePaymentList, gResponse, True)
                        ' The payment is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local TxnID is marked so that it is not added again.
                        If receivePaymentList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                        ' UserData is not part of the QuickBooks reply, so the value saved from
                        ' the database row is put back before writing. First throws if the reply
                        ' parsed to no payment, and the Catch below logs it; the local rows are
                        ' deleted only after this, so they are kept then.
                        receivePaymentList.First().UserData = gUserData

                        ' Delete record just added to the database.
                        DeleteTxnRecordFromDB(TableNameDB, _tempReceivePayment.TxnID)
                        DeleteChildRecordFromDB("appliedtotxnret", _tempReceivePayment.TxnID)

                        ' Linked rows are keyed by each applied TxnID, so the in-memory list built
                        ' in UpdateQB is still needed after the parent rows are gone.
                        For Each appliedToTxnRet As AppliedToTxnRet In _tempReceivePayment.appliedToTxnRetList
                            DeleteChildRecordFromDB("linkedtxnret", appliedToTxnRet.TxnID)
                        Next

                        RaiseEvent StatusEvent("Record deleted on the database...")
                        Call SendResponseToDatabase(receivePaymentList)
                        gOperationResult = "Added"
                        ' The operation flag is cleared with the new TxnID, because the old one no
                        ' longer exists locally after the refresh.
                        SetOperationFieldTxnID(TableNameDB, receivePaymentList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' With database refresh turned off, the local row keeps its operation
                        ' flag.
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed")

                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ReceivePayment. " & gStatusMessage)
                    ' The flag is still cleared on failure, so a rejected record is not resent on
                    ' the next run. The error stays in the error log.
                    SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' When the pre-send check fails, nothing is sent. The check message is stored in
                ' the response slot in place of a QuickBooks reply.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, _errMsg))
                glog.LogEntry(gError, "ReceivePayment table. TxnID: " & _tempReceivePayment.TxnID & ". Error . " & _errMsg)
                NewError(TableNameQB, "AddRecords", _errMsg, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ReceivePayment table. " & ex.Message)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    Private Sub ModRecords(_tempReceivePayment As ReceivePayment, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _errMsg As String = ""
            Dim _errCheckBeforeSend As String = ""
            _errCheckBeforeSend = _tempReceivePayment.CheckBeforeSend_ModRq()
            If _errCheckBeforeSend = "" Then
                Do

                    ' For modifying a ReceivePayment We can only send one ReceivePayment.
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A non-empty result from BuildXml_ModRq leaves the method at once. Nothing is
                    ' sent, logged or cached for this record.
                    If _tempReceivePayment.BuildXml_ModRq <> "" Then
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    ' Send the request and get the response from QuickBooks
                    gResponse = gXmlBuilder.NewSendRequest

                    GetAttributesFromModRs(TableNameQB)
                    ' Status code 3200 means the EditSequence sent is out of date. The reply
                    ' carries the current one, so it is copied onto the record and the same modify
                    ' request is rebuilt and sent again. The loop ends only when a reply comes
                    ' back with any other code.
                    If gStatusCode = "3200" Then
                        Dim templist As New List(Of ReceivePayment)
                        ' First throws if the 3200 reply holds no payment. The Catch below then
                        ' logs the record as a failed modify.
                        WalkReceivePaymentQueryRs(templist, gResponse, False, True)
                        _tempReceivePayment.EditSequence = templist.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gResponse))

                ' We add the record to the database
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"
                    ' the record is updated on the QuickBooks file. We now update the database.
                    If gRefreshDatabase Then

                        ' The record is updated on the database from the response obtained from QuickBooks 
                        ' to the database.
                        receivePaymentList = New List(Of ReceivePayment)
                        WalkReceivePaymentQueryRs(receivePaymentList, gResponse, False, True)
                        receivePaymentList.First().UserData = gUserData
                        Call SendResponseToDatabase(receivePaymentList)
                        SetOperationFieldTxnID(TableNameDB, receivePaymentList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed")

                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ReceivePayment. " & gStatusMessage)
                    SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, _errCheckBeforeSend))
                glog.LogEntry(gError, "ReceivePayment table. TxnID: " & _tempReceivePayment.TxnID & ". Error . " & _errCheckBeforeSend)
                NewError(TableNameQB, "ModRecords", _errCheckBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ReceivePayment table. " & ex.Message)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
