' Pushes local changes to Check rows out to QuickBooks and, in return, removes local rows for
' checks that QuickBooks reports as deleted. UpdateQB reads every row flagged for update, add or
' delete, loads each row's child lines, and then sends each row to ModRecords, AddRecords or
' DeleteRecords according to its Operation value. HandlesDeletedTxnFromQB works the other way: it
' queries QuickBooks for deleted Check transactions and clears those transactions and their child
' tables from the database. All methods share one dataReaderObject field, and each reader must be
' closed before the next query reassigns it. They also share the global status fields
' (gStatusCode, gStatusSeverity, gResponse, gStatusMessage), which each QuickBooks call overwrites
' and the caller then reads.
Imports System.Data.OleDb
Imports System.Xml
Imports Enumerations

Partial Public Class Checks

    ''' <summary>
    ''' Handles deleted txn from QB
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()

        Try
            Dim found As Boolean
            ' The query and GetAttributesTxnDeleted fill the global status fields; the deleted
            ' list is walked only when gStatusCode is "0", which qbXML uses for success.
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.Check)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                For Each bill In gTxnDeletedRetList
                    Dim check As New Check
                    check.TxnID = bill.TxnID
                    Dim appliedToTxnRet As AppliedToTxnRet
                    ' The applied-to rows are read before anything is deleted, because their
                    ' TxnIDs are the only keys for the linkedtxnret rows deleted below.
                    dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", check.TxnID)
                    While dataReaderObject.Read
                        appliedToTxnRet = New AppliedToTxnRet
                        appliedToTxnRet.SetDataFromDB(dataReaderObject)
                        check.appliedToTxnRetList.Add(appliedToTxnRet)
                    End While
                    dataReaderObject.Close()

                    For Each child In check.appliedToTxnRetList
                        dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", child.TxnID)
                        Dim linkedTxn As LinkedTxn
                        While dataReaderObject.Read
                            linkedTxn = New LinkedTxn
                            linkedTxn.SetDataFromDB(dataReaderObject)
                            child.linkedTxnList.Add(linkedTxn)
                        End While
                        dataReaderObject.Close()
                    Next

                    'Delete parts of check
                    For Each itemlinectd In check.appliedToTxnRetList
                        ' Children go first: linked rows keyed by each applied-to TxnID are
                        ' deleted, then the applied-to rows, then the check's own child tables,
                        ' and the check row last.
                        DeleteChildRecordFromDB("linkedtxnret", itemlinectd.TxnID)
                    Next
                    DeleteChildRecordFromDB("appliedtotxnret", check.TxnID)

                    DeleteChildRecordFromDB("linkedtxnret", bill.TxnID)
                    DeleteChildRecordFromDB("expenselineret", bill.TxnID)
                    DeleteChildRecordFromDB("itemlineret", bill.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", bill.TxnID)
                    DeleteTxnRecordFromDB(TableNameDB, bill.TxnID, found)
                    ' found is set by DeleteTxnRecordFromDB, so a deleted transaction that had no
                    ' local row is cleared silently and is not logged.
                    If found Then glog.LogEntry(gInfo, bill.PrintData, "TxnDeleted")
                Next
            End If
        Catch ex As Exception
            ' The reader is closed here so that the next query on the shared field does not find
            ' an open reader.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Check table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Returns False on cancellation or an unexpected error, and True once the loop completes, even
    ''' if some records failed inside it.
    ''' </summary>
    Public Function UpdateQB() As Boolean

        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Check table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. Check table.")
            ' These globals are reset for each run; callers read the request and response lists
            ' afterwards, paired by TxnID.
            gRecordSent = 0
            Dim i As Integer = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            checkListToUpd = New List(Of Check)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Rows are queued in a fixed order, updates first, then adds, then deletes, and the
            ' dispatch loop keeps that order. A query that returns Nothing is skipped.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim bill As New Check
                    bill.SetDataFromDB(dataReaderObject)
                    checkListToUpd.Add(bill)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim bill As New Check
                    bill.SetDataFromDB(dataReaderObject)
                    checkListToUpd.Add(bill)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim bill As New Check
                    bill.SetDataFromDB(dataReaderObject)
                    checkListToUpd.Add(bill)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            For Each item In checkListToUpd

                ' Expense, item and applied-to child lines are loaded into each check before
                ' dispatch, so the send methods work from a complete object; each reader is closed
                ' before the next query.
                dataReaderObject = GetDataRecordsByTableChildName("expenselineret", item.TxnID)
                Dim lineChild As ExpenseLineRet
                While dataReaderObject.Read
                    lineChild = New ExpenseLineRet
                    lineChild.SetDataFromDB(dataReaderObject)
                    item.expenseLineRetList.Add(lineChild)
                End While
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("itemlineret", item.TxnID)
                Dim itemlineChild As ItemLineRet
                While dataReaderObject.Read
                    itemlineChild = New ItemLineRet
                    itemlineChild.SetDataFromDB(dataReaderObject)
                    item.itemLineRetList.Add(itemlineChild)
                End While
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", item.TxnID)
                Dim appliedtotxnretChild As AppliedToTxnRet
                While dataReaderObject.Read
                    appliedtotxnretChild = New AppliedToTxnRet
                    appliedtotxnretChild.SetDataFromDB(dataReaderObject)
                    item.appliedToTxnRetList.Add(appliedtotxnretChild)
                End While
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

            ' The totals come from the current table's entry and serve as the denominators in
            ' RecordEvent progress reports.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            For Each item In checkListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are globals read by the send methods;
                    ' AddRecords copies gUserData onto the record QuickBooks returns.
                    gIDKEYUpdating = item.TxnID
                    gUserData = item.UserData

                    ' Operation is matched exactly against lowercase strings. Any other value
                    ' dispatches nothing but still advances i.
                    If item.Operation = "delete" Then
                        DeleteRecords(item)
                    End If

                    If item.Operation = "add" Then
                        ' i is the request ID and grows once per record of any kind, so IDs are
                        ' not contiguous per operation: for [update, delete, add], ModRecords gets
                        ' 1 and AddRecords gets 3.
                        AddRecords(item, i)
                    End If

                    If item.Operation = "update" Then
                        ModRecords(item, i)
                    End If
                    i = i + 1
                Catch ex As Exception
                    ' A failure in one record is logged and the loop moves on, so one bad check
                    ' does not stop the rest.
                    i = i + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Check table. TxnID:" & item.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' TraceUpdateSave runs only when every record has been attempted without cancellation.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Check table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

#Region "Delete Records"

    ''' <summary>
    ''' Delete a record on the QuickBooks server that has been
    ''' deleted or void on the database
    ''' </summary>
    ''' <param name="_tempCheck">Check object in memory</param>
    Private Sub DeleteRecords(_tempCheck As Check)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' DeleteTxnRecordFromQB sets the global status and response fields that are read
            ' below.
            DeleteTxnRecordFromQB(_tempCheck.TxnID, TableNameQB)

            'Add xml request and response to the list
            gRequestXmlList.Add(Tuple.Create(_tempCheck.TxnID, gXmlBuilder.GetXmlRequest))
            ' The response entry joins the raw reply and any QuickBooks error text. Both entries
            ' are added whether the delete succeeded or failed.
            gResponseXmlList.Add(Tuple.Create(_tempCheck.TxnID, gResponse & gResponseQBError))
            If gStatusCode = "0" Then
                'Deleted Successful
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCheck.TxnID, gMyName)

                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempCheck.TxnID)
                    ' Child rows keyed by the check's TxnID are removed, and then item lines keyed
                    ' by each item group line's TxnLineID.
                    DeleteChildRecordFromDB("linkedtxnret", _tempCheck.TxnID)
                    DeleteChildRecordFromDB("expenselineret", _tempCheck.TxnID)
                    DeleteChildRecordFromDB("itemlineret", _tempCheck.TxnID)
                    DeleteChildRecordFromDB("appliedtotxnret", _tempCheck.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", _tempCheck.TxnID)
                    For Each itemGrp In _tempCheck.itemGroupLineRetList
                        DeleteChildRecordFromDB("itemlineret", itemGrp.TxnLineID)
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCheck.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Check. Record: " & _tempCheck.TxnID & ". " & gStatusMessage, gMyName)
                ' On failure the local row stays and its TxnID is passed to
                ' SetOperationFieldTxnID; the error is also recorded through NewError.
                SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Check table. TxnID:" & _tempCheck.TxnID & ". " & ex.Message, gMyName)
            ' Exceptions are logged and swallowed here, so UpdateQB's per-record handler never
            ' sees them and the loop carries on.
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

#End Region

#Region "Add Records"

    ''' <summary>
    ''' Adds a Check from database info to the QuickBooks server.
    ''' </summary>
    ''' <param name="_tempCheck">check object in memory</param>
    Private Sub AddRecords(_tempCheck As Check, _requestID As Integer)
        Try
            Dim attrValidateCheck As String
            Dim xmlrequest As String
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            xmlrequest = ""
            attrValidateCheck = ""
            ' CheckBeforeSend_AddRq returns an empty string when the check can be sent, and
            ' otherwise the validation message used in the Else branch.
            attrValidateCheck = _tempCheck.CheckBeforeSend_AddRq()
            If attrValidateCheck = "" Then
                ' The header carries _requestID, the loop counter from UpdateQB.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty return from BuildXml_AddRq ends the method here: nothing is sent,
                ' logged or added to the XML lists.
                If _tempCheck.BuildXml_AddRq <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends the built request, and GetAttributesFromAddRs then parses
                ' the reply into the global status fields.
                xmlrequest = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)

                If gResponseQBError <> "" Then
                    ' QuickBooks error text, when present, takes priority over the severity as the
                    ' stored result.
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempCheck.TxnID, gXmlBuilder.GetXmlRequest))
                ' The response entry stores the string returned by NewSendRequest.
                gResponseXmlList.Add(Tuple.Create(_tempCheck.TxnID, xmlrequest))

                ' Success is any severity other than "Error" with a non-empty reply, so a warning
                ' still counts as an add.
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        'Refresh record on the database
                        checkList = New List(Of Check)
                        ' WalkCheckQueryRs parses the add reply into checkList, giving the check
                        ' as QuickBooks stored it, including its TxnID.
                        WalkCheckQueryRs(checkList, gResponse, True, False)
                        ' The check is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local TxnID is marked so that it is not added again.
                        If checkList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)

                        ' The user data saved from the local row in UpdateQB is copied onto the
                        ' returned record, so writing it back keeps that value.
                        checkList.First.UserData = gUserData
                        ' The local rows are deleted before SendResponseToDatabase writes the
                        ' returned record. Deletes keyed by the local TxnID therefore cannot
                        ' remove the new rows, even when both IDs are the same.
                        DeleteTxnRecordFromDB(TableNameDB, _tempCheck.TxnID)
                        DeleteChildRecordFromDB("linkedtxnret", _tempCheck.TxnID)
                        DeleteChildRecordFromDB("expenselineret", _tempCheck.TxnID)
                        DeleteChildRecordFromDB("itemlineret", _tempCheck.TxnID)
                        DeleteChildRecordFromDB("appliedtotxnret", _tempCheck.TxnID)
                        DeleteChildRecordFromDB("itemgrouplineret", _tempCheck.TxnID)
                        For Each itemGrp In _tempCheck.itemGroupLineRetList
                            DeleteChildRecordFromDB("itemlineret", itemGrp.TxnLineID)
                        Next
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        SendResponseToDatabase(checkList)
                        gOperationResult = "Added"

                        ' The record is marked under the TxnID that QuickBooks returned, because
                        ' the row under the local ID has just been deleted.
                        SetOperationFieldTxnID(TableNameDB, checkList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Check. " & gStatusMessage, gMyName)
                    ' On a QuickBooks error the local row is kept and passed to
                    ' SetOperationFieldTxnID under its own TxnID.
                    SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")

                End If
            Else
                ' When validation fails, nothing is sent: the request entry is empty and the
                ' response entry holds the validation message, so the pair still appears in the
                ' lists.
                gRequestXmlList.Add(Tuple.Create(_tempCheck.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempCheck.TxnID, attrValidateCheck))
                glog.LogEntry(gError, "Check table. TxnID: " & _tempCheck.TxnID & ". Error . " & attrValidateCheck, gMyName)
                NewError(TableNameQB, "AddRecords", attrValidateCheck, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Check table. TxnID:" & _tempCheck.TxnID & ". " & ex.Message, gMyName)
            ' As in DeleteRecords, the exception is logged here and not rethrown, so UpdateQB
            ' moves on to the next record.
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

#End Region

End Class
